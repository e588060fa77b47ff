''' <summary>
''' Lets the user choose one of the three sending options for the shared reporter in
''' modGlobal.ErrorReporting. On load it labels its controls through GetStringByID, which falls back
''' to the English text given here when the loaded language has no string for the id, and it checks
''' the radio button that matches the current option. OK writes the checked choice back and saves;
''' Cancel only closes, so the option is left as it was, as the dialog test shows.
''' </summary>
Public Class frmErrorSettings

    Private Sub frmErrorSettings_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = GetStringByID(2016, "Error Reporting")
        rdoSend.Text = GetStringByID(2017, "Send error reports automatically")
        rdoAsk.Text = GetStringByID(2018, "Ask me before sending an error report")
        rdoNoSend.Text = GetStringByID(2019, "Never send error reports")
        btnOK.Text = GetStringByID(2020, "OK")
        btnCancel.Text = GetStringByID(2021, "Cancel")

        ' An option outside these three leaves every button unchecked; OK then keeps the old
        ' option but still saves.
        Select Case modGlobal.ErrorReporting.ErrorOption
            Case ErrorReporting.ERROROPTIONTYPES.EOT_SEND
                rdoSend.Checked = True
            Case ErrorReporting.ERROROPTIONTYPES.EOT_ASK
                rdoAsk.Checked = True
            Case ErrorReporting.ERROROPTIONTYPES.EOT_NOSEND
                rdoNoSend.Checked = True
        End Select
    End Sub

    Private Sub btnOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnOK.Click
        With modGlobal.ErrorReporting
            If rdoSend.Checked Then
                .ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_SEND
            ElseIf rdoAsk.Checked Then
                .ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_ASK
            ElseIf rdoNoSend.Checked Then
                .ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_NOSEND
            End If
            ' Save runs even when the choice did not change.
            .Save()
        End With
        Me.Close()
    End Sub

    Private Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        Me.Close()
    End Sub

End Class
