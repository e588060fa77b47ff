Public Class SubmitReportTests

    <Fact>
    Sub SubmitReport_OkClearsAndResaves_OtherReplyKeepsErrors()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Using server As New UploadServer("OK" & vbLf)
            Assert.False(er.SubmitReport())
        End Using
        Assert.Single(er.Errors)

        Using server As New UploadServer("OK")
            Assert.True(er.SubmitReport())
        End Using
        Assert.Empty(er.Errors)
        Assert.DoesNotContain("boom", File.ReadAllText(LogPath(er)))
    End Sub

    <Fact>
    Sub SubmitReportOnThread_OkClearsErrors()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Using server As New UploadServer("OK")
            er.SubmitReportOnThread()
            WaitFor(Function() er.Errors.Count = 0)
            Assert.Equal(1, server.Requests)
        End Using
        Assert.Empty(er.Errors)
    End Sub

    <Fact>
    Sub SubmitReportOnThread_RetriesTwiceAfterFailedUploads()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Using server As New UploadServer("down", 500)
            er.SubmitReportOnThread()
            WaitFor(Function() server.Requests >= 3)
            Threading.Thread.Sleep(1000)
            Assert.Equal(3, server.Requests)
        End Using
        Assert.Single(er.Errors)
    End Sub

End Class
