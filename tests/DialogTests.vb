''' <summary>
''' Drives both dialogs through the reporter's toolstrip button and ShowSubmitForm. Each modal
''' window is answered by the timer from AnswerDialogs while the test thread is blocked inside
''' ShowDialog. The assertions then check which forms opened, in what order, and what the reporter
''' and its saved log hold afterwards.
''' </summary>
Public Class DialogTests

    <Fact>
    Sub ButtonClick_SwitchToAskWithErrorsOpensSubmitDialog_CancelChangesNothing()
        Dim er As ErrorReporting = NewReporter()
        ' The test starts from EOT_SEND, so choosing ask is a real change.
        er.ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_SEND
        er.AddError("boom", "Main")
        Dim opened As New List(Of String)
        Using host As New Form, strip As New ToolStrip
            strip.Items.Add(New ToolStripButton("Update") With {.Name = "tlsBtnUpdater"})
            host.Controls.Add(strip)
            ' The reporter's button is inserted right after tlsBtnUpdater, at index 1, which is
            ' the item clicked below.
            er.Init(strip)

            Using AnswerDialogs(Sub(f)
                                    opened.Add(f.Name)
                                    If TypeOf f Is frmErrorSettings Then
                                        DirectCast(f, frmErrorSettings).rdoAsk.Checked = True
                                        DirectCast(f, frmErrorSettings).btnOK.PerformClick()
                                    Else
                                        DirectCast(f, frmSubmitErrorReport).btnDontSend.PerformClick()
                                    End If
                                End Sub)
                ' The click blocks in the settings dialog's modal loop. Once ask is chosen with an
                ' error logged, the submit dialog opens next and is answered with Don't Send.
                strip.Items(1).PerformClick()
            End Using
            Assert.Equal({"frmErrorSettings", "frmSubmitErrorReport"}, opened)
            Assert.Equal(ErrorReporting.ERROROPTIONTYPES.EOT_ASK, er.ErrorOption)
            ' Read from the saved file, this shows that OK's Save wrote the option under its enum
            ' name.
            Assert.Equal("EOT_ASK", LogElement(er, "erroroption"))

            opened.Clear()
            Using AnswerDialogs(Sub(f)
                                    opened.Add(f.Name)
                                    DirectCast(f, frmErrorSettings).rdoNoSend.Checked = True
                                    DirectCast(f, frmErrorSettings).btnCancel.PerformClick()
                                End Sub)
                ' Cancel must discard the radio choice, and only the settings dialog may open this
                ' time.
                strip.Items(1).PerformClick()
            End Using
            Assert.Equal({"frmErrorSettings"}, opened)
            Assert.Equal(ErrorReporting.ERROROPTIONTYPES.EOT_ASK, er.ErrorOption)
        End Using
    End Sub

    <Fact>
    Sub SubmitDialog_DontSendSavesTheDenial()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Using AnswerDialogs(Sub(f) DirectCast(f, frmSubmitErrorReport).btnDontSend.PerformClick())
            er.ShowSubmitForm(Nothing)
        End Using
        Assert.True(er.IsUserDenied)
        Assert.Equal("true", LogElement(er, "isuserdenied"))
    End Sub

    <Fact>
    Sub SubmitDialog_ListsErrors_SendStoresEmailAndComments()
        Dim er As ErrorReporting = NewReporter()
        er.Email = "old@mail.example"
        er.AddError("boom", "Main")
        Dim listed As String = Nothing, shownEmail As String = Nothing
        ' Any reply other than "OK" leaves the errors in place; the server exists so the threaded
        ' upload that Send starts has somewhere to go.
        Using server As New UploadServer("not now")
            Using AnswerDialogs(Sub(f)
                                    With DirectCast(f, frmSubmitErrorReport)
                                        listed = .lvwErrors.Items(0).Text
                                        shownEmail = .txtEmail.Text
                                        .txtEmail.Text = "user@mail.example"
                                        .txtComments.Text = "it broke"
                                        .btnSend.PerformClick()
                                    End With
                                End Sub)
                er.ShowSubmitForm(Nothing)
            End Using
            ' The wait lets the upload reach the server before the server is disposed.
            WaitFor(Function() server.Requests = 1)
        End Using
        Assert.Equal("boom", listed)
        Assert.Equal("old@mail.example", shownEmail)
        Assert.Equal("user@mail.example", LogElement(er, "email"))
        ' The byte array is stored in the XML log as base64 and is decoded back here.
        Assert.Equal("it broke", Text.Encoding.UTF8.GetString(Convert.FromBase64String(LogElement(er, "comments"))))
    End Sub

End Class
