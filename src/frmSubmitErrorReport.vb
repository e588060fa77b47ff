''' <summary>
''' Lists the shared reporter's recorded errors with their dates, alongside the e-mail and comments
''' stored earlier, and lets the user send the report or decline. Send stores the edited e-mail and
''' the comments as UTF-8 bytes and starts the upload on another thread. Don't Send marks the user
''' as having declined and saves that choice.
''' </summary>
Public Class frmSubmitErrorReport

    Private Sub frmSubmitErrorReport_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Text = GetStringByID(2022, "Send Error Report")
        btnSend.Text = GetStringByID(2023, "Send")
        btnDontSend.Text = GetStringByID(2024, "Don't Send")

        With modGlobal.ErrorReporting
            ' An upload that completes on another thread may be removing the errors it sent.
            SyncLock modGlobal.ErrorReporting
                For Each err As ErrorLog In .Errors
                    ' Each error is one row, with the message in the first column and its date as
                    ' a subitem.
                    lvwErrors.Items.Add(err.Message).SubItems.Add(err.ErrorDate.ToString())
                Next
            End SyncLock
            txtEmail.Text = .Email
            ' Comments are kept as bytes, and Nothing means none were stored; they are decoded as
            ' UTF-8 to match how Send encodes them.
            If .Comments IsNot Nothing Then txtComments.Text = System.Text.Encoding.UTF8.GetString(.Comments)
        End With
    End Sub

    Private Sub btnSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSend.Click
        With modGlobal.ErrorReporting
            .Email = txtEmail.Text
            .Comments = System.Text.Encoding.UTF8.GetBytes(txtComments.Text)
            .SubmitReportOnThread()
        End With
        Me.Close()
    End Sub

    Private Sub btnDontSend_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDontSend.Click
        With modGlobal.ErrorReporting
            .IsUserDenied = True
            .Save()
        End With
        Me.Close()
    End Sub

End Class
