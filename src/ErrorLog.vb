Imports System.Xml.Serialization

''' <summary>
''' One recorded error as it is written in the log file.
''' </summary>
<Serializable()> _
Public Class ErrorLog

    <XmlElementAttribute("message")> _
    Public Property Message As String = ""
    <XmlElementAttribute("date")> _
    Public Property ErrorDate As Date = Nothing
    <XmlElementAttribute("source")> _
    Public Property Source As String = ""

    ''' <summary>
    ''' XmlSerializer needs a public parameterless constructor.
    ''' </summary>
    Public Sub New()
    End Sub

    Public Sub New(ByVal vMessage As String, ByVal vDate As Date, ByVal vSource As String)
        Me.Message = vMessage
        Me.ErrorDate = vDate
        Me.Source = vSource
    End Sub

End Class
