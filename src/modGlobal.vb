Imports WTLanguageManager.Classes

Module modGlobal

    Public ErrorReporting As ErrorReporting
    Public Language As Language

    ''' <summary>
    ''' Returns the loaded language's string for vID, or vDefault when it has none.
    ''' </summary>
    Public Function GetStringByID(ByVal vID As Integer, ByVal vDefault As String) As String
        Dim s As String = If(Language Is Nothing, Nothing, Language.GetStringByID(vID))
        Return If(String.IsNullOrEmpty(s), vDefault, s)
    End Function

End Module
