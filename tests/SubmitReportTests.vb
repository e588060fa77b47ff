''' <summary>
''' Checks uploads against an UploadServer reached through the process-wide proxy. The server's Hold
''' event lets a test add an error while an upload is in flight, which shows that success removes
''' only the errors that were sent. A failing server shows how many attempts the threaded send
''' makes.
''' </summary>
Public Class SubmitReportTests

    <Fact>
    Sub SubmitReport_OkRemovesTheUploadedErrorsAndResaves_OtherReplyKeepsErrors()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        ' The reply must be exactly "OK"; with a trailing line feed the submit fails and the error
        ' is kept.
        Using server As New UploadServer("OK" & vbLf)
            Assert.False(er.SubmitReport())
        End Using
        Assert.Single(er.Errors)

        Using server As New UploadServer("OK")
            ' The server counts the request and then waits, so the error added meanwhile is not
            ' part of this upload.
            server.Hold.Reset()
            Threading.Tasks.Task.Run(Sub()
                                         WaitFor(Function() server.Requests = 1)
                                         er.AddError("during upload", "Main")
                                         server.Hold.Set()
                                     End Sub)
            Assert.True(er.SubmitReport())
        End Using
        Assert.Equal("during upload", Assert.Single(er.Errors).Message)
        ' The log is saved again after success and no longer holds the uploaded error.
        Assert.DoesNotContain("boom", File.ReadAllText(LogPath(er)))
    End Sub

    <Fact>
    Sub SubmitReportOnThread_OkClearsOnlyTheUploadedErrors()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Using server As New UploadServer("OK")
            server.Hold.Reset()
            er.SubmitReportOnThread()
            WaitFor(Function() server.Requests = 1)
            er.AddError("during upload", "Main")
            server.Hold.Set()
            WaitFor(Function() er.Errors.Count < 2)
            Assert.Equal(1, server.Requests)
        End Using
        Assert.Equal("during upload", Assert.Single(er.Errors).Message)
    End Sub

    <Fact>
    Sub SubmitReportOnThread_RetriesTwiceAfterFailedUploads()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        ' A status of 500 makes every attempt fail.
        Using server As New UploadServer("down", 500)
            er.SubmitReportOnThread()
            WaitFor(Function() server.Requests >= 3)
            ' The extra second gives any further retry time to arrive, so exactly three requests
            ' means one attempt plus two retries.
            Threading.Thread.Sleep(1000)
            Assert.Equal(3, server.Requests)
        End Using
        Assert.Single(er.Errors)
    End Sub

End Class
