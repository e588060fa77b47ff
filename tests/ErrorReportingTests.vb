''' <summary>
''' Checks the reporter's own behaviour without dialogs: the details it collects when constructed,
''' how AddError orders and writes the log, a Save and Load round trip, Delete, copying the log, the
''' folder-path helpers, mailing the log, the toolstrip button and language switching. Every test
''' except the first starts from NewReporter, so no log is left over from an earlier test.
''' </summary>
Public Class ErrorReportingTests

    <Fact>
    Sub Start_CollectsSystemDetails_BecomesGlobal_LoadsEnglish()
        Dim er As New ErrorReporting(Nothing)
        Dim self As String = GetType(ErrorReportingTests).Assembly.Location

        Assert.Equal(self, er.ExecutablePath)
        Assert.Equal(New FileInfo(self).LastWriteTime, er.BuildDate)
        Assert.Equal(Application.ProductName, er.ProductName)
        Assert.NotEmpty(er.OSName)
        Assert.NotEmpty(er.OSVersion)
        Assert.NotEmpty(er.OSArchitecture)
        Assert.NotEmpty(er.Locale)
        Assert.Empty(er.Errors)
        ' Constructing a reporter makes it the global one, so the dialogs and GetStringByID work
        ' against the latest instance.
        Assert.Same(er, modGlobal.ErrorReporting)
        ' The constructor loads the embedded English strings, where id 2016 reads "Error
        ' Reporting".
        Assert.Equal("Error Reporting", GetStringByID(2016, ""))
    End Sub

    <Fact>
    Sub AddError_PutsNewestFirst_IgnoresEmpty_ClearsDenial_WritesLog()
        Dim er As ErrorReporting = NewReporter()
        ' Denial is set first to show that adding an error clears it.
        er.IsUserDenied = True
        er.AddError("first", "Main")
        ' An empty message is dropped, so only two errors remain.
        er.AddError("", "Main")
        er.AddError("second", "Main")

        Assert.Equal({"second", "first"}, er.Errors.Select(Function(e) e.Message))
        Assert.False(er.IsUserDenied)
        ' AddError writes the log itself, newest first, with no explicit Save.
        Dim logged = XDocument.Load(LogPath(er)).Root.Element("errors").Elements("errorlog")
        Assert.Equal({"second", "first"}, logged.Select(Function(e) e.Element("message").Value))
    End Sub

    <Fact>
    Sub SaveLoad_BringsBackUserDataAndOption_KeepsSystemDetails()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("disk full", "Main")
        er.ErrorOption = ErrorReporting.ERROROPTIONTYPES.EOT_NOSEND
        er.Email = "user@mail.example"
        er.Comments = {1, 2, 3}
        er.IsUserDenied = True
        Assert.True(er.Save())

        Dim back As New ErrorReporting(Nothing)
        ' Set before Load and still present afterwards, this shows that Load restores user data
        ' and the option but not system details.
        back.OSName = "this run"
        Assert.True(back.Load())
        Assert.Equal("disk full", back.Errors.Single().Message)
        Assert.Equal("Main", back.Errors.Single().Source)
        Assert.Equal(ErrorReporting.ERROROPTIONTYPES.EOT_NOSEND, back.ErrorOption)
        Assert.Equal("user@mail.example", back.Email)
        Assert.Equal(New Byte() {1, 2, 3}, back.Comments)
        Assert.True(back.IsUserDenied)
        Assert.Equal("this run", back.OSName)

        back.Delete()
        ' With the log deleted there is nothing to read, so Load reports False.
        Assert.False(back.Load())
    End Sub

    <Fact>
    Sub Delete_RemovesTheLog()
        Dim er As ErrorReporting = NewReporter()
        er.AddError("boom", "Main")
        Assert.True(File.Exists(LogPath(er)))
        Assert.True(er.Delete())
        Assert.False(File.Exists(LogPath(er)))
    End Sub

    <Fact>
    Sub SaveToDisk_CopiesTheLog_NeverOverwrites()
        Dim er As ErrorReporting = NewReporter()
        Dim target As String = Path.Combine(NewTempDir(), "copy.log")
        ' With no log yet there is nothing to copy, so the result is False.
        Assert.False(er.SaveToDisk(target))

        er.AddError("first", "Main")
        Assert.True(er.SaveToDisk(target))
        er.AddError("second", "Main")
        ' The second copy reports True, yet the file still lacks "second", so an existing target
        ' is never overwritten.
        Assert.True(er.SaveToDisk(target))
        Assert.Contains("first", File.ReadAllText(target))
        Assert.DoesNotContain("second", File.ReadAllText(target))
    End Sub

    <Fact>
    Sub FolderPaths_AreCompanyProductAndMajorMinorVersion()
        Dim er As ErrorReporting = NewReporter()
        Dim exe As String = GetType(ErrorReportingTests).Assembly.Location
        ' The expected folder names carry "2.3" after the product name, the major and minor parts
        ' of the executable's version.
        Dim roaming As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "Company", "Product 2.3")
        Dim common As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), "Company", "Product 2.3")

        Assert.Equal(roaming, er.GetSystemRoamingFolderPath(exe, "Company", "Product"))
        ' The default member returns the same roaming path as GetSystemRoamingFolderPath.
        Assert.Equal(roaming, er(exe, "Company", "Product"))
        Assert.Equal(common, er.GetCommonRoamingFolderPath(exe, "Company", "Product"))
    End Sub

    <Fact>
    Sub SendToEmail_MailsTheLogOnlyWhenThereIsOne()
        Dim er As ErrorReporting = NewReporter()
        Assert.False(er.SendToEmail())
        er.AddError("boom", "Main")
        Assert.True(er.SendToEmail())
    End Sub

    <Fact>
    Sub Init_InsertsTheButtonAfterTheNamedItem_EnabledMirrorsIt()
        Dim er As ErrorReporting = NewReporter()
        Dim strip As New ToolStrip
        strip.Items.Add(New ToolStripButton("Open") With {.Name = "tlsBtnOpen"})
        strip.Items.Add(New ToolStripButton("Update") With {.Name = "tlsBtnUpdater"})
        strip.Items.Add(New ToolStripButton("Exit") With {.Name = "tlsBtnExit"})

        ' An unknown item name inserts nothing and leaves the reporter disabled.
        er.Init(strip, "tlsBtnMissing")
        Assert.Equal(3, strip.Items.Count)
        Assert.False(er.Enabled)

        er.Init(strip)
        ' The button is inserted at index 2, right after tlsBtnUpdater at index 1.
        Assert.Equal("Error Reporting", strip.Items(2).Text)
        Assert.NotNull(strip.Items(2).Image)
        er.Enabled = False
        Assert.False(strip.Items(2).Enabled)
    End Sub

    <Fact>
    Sub ChangeLanguage_AddsThePrefix_FallsBackToEnglish_RefreshesTheButton()
        Dim dir As String = NewTempDir()
        ' The file on disk carries the Error_ prefix, while ChangeLanguage is given the name
        ' without it.
        File.WriteAllText(Path.Combine(dir, "Error_German.xml"), "<language name=""German""><string id=""2016"">Fehlerberichte</string></language>")
        Dim er As ErrorReporting = NewReporter()
        Dim strip As New ToolStrip
        strip.Items.Add(New ToolStripButton("Update") With {.Name = "tlsBtnUpdater"})
        er.Init(strip)

        Assert.True(er.ChangeLanguage(Path.Combine(dir, "German.xml")))
        Assert.Equal("Fehlerberichte", strip.Items(1).Text)
        ' A missing file returns False and reverts to English, and the button text follows either
        ' way.
        Assert.False(er.ChangeLanguage(Path.Combine(dir, "French.xml")))
        Assert.Equal("Error Reporting", strip.Items(1).Text)
    End Sub

End Class
