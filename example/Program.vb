' A host program for the error-reporting library: it records the errors that it does not
' handle, and acts on the option that the user chose in the settings dialog.
Module Program

    ''' <summary>
    ''' The form is built before Main runs, but its Reporting field stays Nothing until the form's
    ''' Load handler fills it, so the exception handler below relies on errors arriving only after
    ''' Load.
    ''' </summary>
    Private mMainForm As New MainForm

    Sub Main()
        ' Application.ThreadException receives exceptions thrown from UI-thread message handlers,
        ' such as the deliberate throw in the button's Click handler, and handling it keeps the
        ' program running instead of showing the default error dialog.
        AddHandler Application.ThreadException, AddressOf OnThreadException
        Application.Run(mMainForm)
    End Sub

    Private Sub OnThreadException(ByVal sender As Object, ByVal e As Threading.ThreadExceptionEventArgs)
        With mMainForm.Reporting
            ' The error is recorded before the option is read, so a send or the submit dialog
            ' already includes it.
            .AddError(e.Exception.Message, e.Exception.Source)
            Select Case .ErrorOption
                Case ErrorReporting.ERROROPTIONTYPES.EOT_SEND
                    .SubmitReportOnThread()
                Case ErrorReporting.ERROROPTIONTYPES.EOT_ASK
                    If Not .IsUserDenied Then .ShowSubmitForm(mMainForm)
                ' With this option the error stays in the log only and nothing is sent.
                Case ErrorReporting.ERROROPTIONTYPES.EOT_NOSEND
            End Select
        End With
    End Sub

End Module

Class MainForm
    Inherits Form

    Public Reporting As ErrorReporting
    Private tlsMain As New ToolStrip

    Public Sub New()
        Text = "Example Host"
        ClientSize = New Size(600, 160)
        ' Init places the reporter's button after the item named "tlsBtnUpdater", so this button
        ' must exist before Load runs.
        tlsMain.Items.Add(New ToolStripButton("Check for Updates") With {.Name = "tlsBtnUpdater"})
        ' The lambda reads Reporting only when clicked, which is after Load has created it.
        tlsMain.Items.Add(New ToolStripButton("E-mail Error Log", Nothing, Sub() Reporting.SendToEmail()))
        Dim btnError As New Button With {.Text = "Cause an Error", .AutoSize = True, .Location = New Point(12, 60)}
        AddHandler btnError.Click, Sub() Throw New InvalidOperationException("The example host failed on purpose.")
        Controls.Add(btnError)
        Controls.Add(tlsMain)
    End Sub

    Private Sub MainForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' Load reads any saved log and option into the new reporter, then Init adds its button to
        ' the strip.
        Reporting = New ErrorReporting(Nothing)
        Reporting.Load()
        Reporting.Init(tlsMain)
    End Sub

End Class
