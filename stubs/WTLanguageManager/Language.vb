' Stand-in for the maker's WTLanguageManager library, which can't be had here. It holds only
' the members that WTErrorReporting.Errors calls. A language file is XML of the form
' <language name="..."><string id="2016">text</string>...</language>.
Imports System.Xml.Linq

Namespace Classes

    Public Class Language

        Private mStrings As New Dictionary(Of Integer, String)

        Public Sub LoadDefaultLanguage(ByVal vText As String)
            Read(XDocument.Parse(vText))
        End Sub

        ''' <summary>
        ''' Returns False, keeping the strings already loaded, when the file is missing or is
        ''' not a language file.
        ''' </summary>
        Public Function LoadLanguage(ByVal vPath As String) As Boolean
            Dim doc As XDocument
            Try
                doc = XDocument.Parse(IO.File.ReadAllText(vPath))
            Catch ex As Exception
                Return False
            End Try
            If doc.Root.Name.LocalName <> "language" Then Return False
            Read(doc)
            Return True
        End Function

        ''' <summary>
        ''' Returns Nothing when the loaded language has no string with this id.
        ''' </summary>
        Public Function GetStringByID(ByVal vID As Integer) As String
            Dim s As String = Nothing
            mStrings.TryGetValue(vID, s)
            Return s
        End Function

        Private Sub Read(ByVal vDoc As XDocument)
            mStrings.Clear()
            For Each e As XElement In vDoc.Root.Elements("string")
                mStrings(CInt(e.Attribute("id").Value)) = e.Value
            Next
        End Sub

    End Class

End Namespace
