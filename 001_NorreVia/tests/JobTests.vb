''' <summary>
''' One test per add-in job of JOBS.md, the add-in started and driven by the Outlook host. Job 7
''' (Ctrl+click on the hint picture) is left out: the Ctrl key state comes from the X server. Job 9
''' is in LogTests, job 12 needs COM.
''' </summary>
Public Class JobTests
    Inherits HostTest

    <Fact>
    Public Sub Job01_StartUpTakesLanguageSettingsAndRenamesTheSharedRibbon()
        ' The settings are stored before the host starts, because the checks below expect startup
        ' to apply them: LangCode sets the UI culture, and CurrLang and DoProto set the globals of
        ' the same names.
        SaveSetting("DranoNia", "OlAttachmScanner", "LangCode", "en-US")
        SaveSetting("DranoNia", "OlAttachmScanner", "CurrLang", "1")
        SaveSetting("DranoNia", "OlAttachmScanner", "DoProto", "1")

        ' No files are passed, so the selected mail carries no attachments; this job only looks at
        ' what startup leaves behind.
        Dim objModule As AddinModule = StartHost({})

        Assert.Equal("en-US", Threading.Thread.CurrentThread.CurrentUICulture.Name)
        Assert.Equal("Options", objModule.rbtnOptions.Caption)
        Assert.Equal(1, CurrLang)
        Assert.True(DoProto)
        Assert.Equal("NorreVia.AddinModule", gstrProgID)
        Assert.Equal(txtTitel_1, txtTitel)
        Assert.Equal(3, objModule.rcmVTScanner.ContextMenuNames.Count)
        ' The host builds its XML with a "shared:" prefix and an xmlns:shared declaration. The XML
        ' handed back from OnRibbonBeforeLoad instead has the qualified ids under
        ' "OBVATO:DranoNia" and contains no "shared" at all, so the add-in rewrote the namespace
        ' itself.
        Assert.Contains("idQ=""OBVATO:DranoNia""", m_Host.RibbonXml)
        Assert.DoesNotContain("shared", m_Host.RibbonXml)
        ' The host passes itself to RaiseOnRibbonLoaded as the IRibbonUI, so the add-in's ribbon
        ' handle must be that same object.
        Assert.Same(m_Host, MyRibbon)
        ' The startup entry appears only because DoProto was switched on above.
        Assert.Contains(" - Startup: ", ReadLog())
    End Sub

    <Fact>
    Public Sub Job02_LicenceCheckGivesTheFreeVersionNoMaintenanceEnd()
        StartHost({})

        ' DateTime.MaxValue stands for no maintenance end. Together with GratisVers, it shows that
        ' the licence check at startup settled on the free version.
        Assert.Equal(DateTime.MaxValue, m_LicResult)
        Assert.True(GratisVers)
        ' The update client can't load under Mono: logged, no dialog.
        Assert.Contains("! bgwInitLICChecker_RunWorkerCompleted", ReadLog())
        ' The only open form is the host window, so the failed update client left no dialog
        ' behind.
        Assert.Single(Application.OpenForms)
    End Sub

    <Fact>
    Public Sub Job03_ScanChecksEachAttachmentOfTheSelectedMail()
        ' The third attachment has the first one's name: each is saved and checked on its own.
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha"), MakeFile("b.bin", "beta"), MakeFile(Path.Combine("other", "a.txt"), "gamma")})

        ' Press clicks the button and hands the scan dialog to the callback. A False return has
        ' the callback called again later, and True ends the wait (see the rate-limit test below).
        Press(objModule.sbtnRunAddIn,
              Function(frm)
                  Assert.Equal(3, frm.dgvFiles.Rows.Count)
                  For Each r As DataGridViewRow In frm.dgvFiles.Rows
                      Assert.Equal(Res.txtReportFound, r.Cells(frm.colAction.Index).Value)
                      ' Each row's Tag holds the ScanResult, and its Permalink is a file URI for a
                      ' report that exists on disk.
                      Assert.True(File.Exists(New Uri(Assert.IsType(Of VirusTotalNet.Results.ScanResult)(r.Tag).Permalink).LocalPath))
                  Next
                  ' Two attachments share the name a.txt, yet there are three distinct permalinks,
                  ' so no report was reused by name.
                  Assert.Equal(3, frm.dgvFiles.Rows.Cast(Of DataGridViewRow)().Select(Function(r) CType(r.Tag, VirusTotalNet.Results.ScanResult).Permalink).Distinct().Count())
                  Assert.Equal(Res.txtCheckDone & Res.txtResultsClickButton, frm.lblHint.Text)
                  AssertShowsWhole(frm.lblHint)
                  Return True
              End Function)

        ' Each attachment is saved in its own numbered folder under temp/VTScanner, counting from
        ' 1. Folder 1 still holds "alpha" and not "gamma", so the later a.txt did not overwrite
        ' the first.
        Assert.Equal("alpha", File.ReadAllText(Path.Combine(m_Dir, "temp", "VTScanner", "1", "a.txt")))
        Assert.True(File.Exists(Path.Combine(m_Dir, "temp", "VTScanner", "2", "b.bin")))
    End Sub

    <Fact>
    Public Sub Job04_ContextMenuScansTheChosenAttachment()
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha"), MakeFile("b.bin", "beta")})
        ' The last attachment, b.bin, becomes the context menu's selection.
        Dim objAtt As Outlook.Attachment = m_Host.Mail.Attachments.Cast(Of Outlook.Attachment)().Last()

        ' The third argument is the click context, an AttachmentSelection like the one the host's
        ' context menu passes. Only that attachment gets a row.
        Press(objModule.rbtnVTScanner,
              Function(frm)
                  Dim r As DataGridViewRow = Assert.Single(frm.dgvFiles.Rows.Cast(Of DataGridViewRow)())
                  Assert.Equal("b.bin", r.Cells(frm.colFilename.Index).Value)
                  Assert.IsType(Of VirusTotalNet.Results.ScanResult)(r.Tag)
                  Return True
              End Function, New Outlook.AttachmentSelection(objAtt))
    End Sub

    <Theory>
    <InlineData(2)>
    <InlineData(1)>
    Public Sub Job05_RateLimitShowsBusyHintWaitsAndResumes(intFiles As Integer)
        ' With intFiles = 1, only a.txt is attached.
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha"), MakeFile("b.bin", "beta")}.Take(intFiles).ToArray())
        ' One request a minute, none made yet: the first look-up goes through and its upload is
        ' refused. The second row's look-up starts the wait; with one row, nothing follows the upload.
        CType(GetType(VirusTotalNet.VirusTotal).GetField("s_requests", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing), Queue(Of DateTime)).Clear()
        Environment.SetEnvironmentVariable("VIRUSTOTAL_REQUESTS_PER_MINUTE", "1")
        Dim blnWaited As Boolean = False

        Press(objModule.sbtnRunAddIn,
              Function(frm)
                  If frm.btnAbort.Visible Then
                      ' While the scan runs (abort button shown), returning False keeps the
                      ' callback polling. It acts once, on the first tick with the wait timer
                      ' running, and afterwards only waits for the scan to finish.
                      If blnWaited OrElse Not frm.tmrWait.Enabled Then Return False
                      Assert.Equal(Res.HintVTBusy, frm.lblHint.Text)
                      AssertShowsWhole(frm.lblHint)
                      ' The busy hint must sit left of the abort button and above the progress
                      ' bar, so nothing overlaps it.
                      Assert.True(frm.lblHint.Right < frm.btnAbort.Left AndAlso frm.lblHint.Bottom <= frm.pbStatus.Top)
                      Assert.False(frm.btnDone.Enabled)
                      ' The quota is back; the minute's wait is cut short.
                      Environment.SetEnvironmentVariable("VIRUSTOTAL_REQUESTS_PER_MINUTE", "1000")
                      ' Restarting the timer with a 100 ms interval makes the pending wait end
                      ' almost at once instead of after the full interval.
                      frm.tmrWait.Stop()
                      frm.tmrWait.Interval = 100
                      frm.tmrWait.Start()
                      blnWaited = True
                      Return False
                  End If
                  ' The dialog may only finish after the shortened wait, with every row holding a
                  ' ScanResult, so the refused upload was tried again.
                  Assert.True(blnWaited)
                  Assert.All(frm.dgvFiles.Rows.Cast(Of DataGridViewRow)(), Sub(r) Assert.IsType(Of VirusTotalNet.Results.ScanResult)(r.Tag))
                  Assert.Equal(Res.txtCheckDone & Res.txtResultsClickButton, frm.lblHint.Text)
                  Return True
              End Function)
    End Sub

    <Fact>
    Public Sub Job05_AbortClosesTheWaitingDialog()
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha"), MakeFile("b.bin", "beta")})
        ' One request a minute lets the scan reach the wait timer.
        Environment.SetEnvironmentVariable("VIRUSTOTAL_REQUESTS_PER_MINUTE", "1")

        ' Press returns only once the dialog has closed.
        Press(objModule.sbtnRunAddIn,
              Function(frm)
                  ' Abort is clicked once the wait has started. The callback never returns True,
                  ' so Press ends only because abort closed the dialog.
                  If frm.tmrWait.Enabled Then frm.btnAbort.PerformClick()
                  Return False
              End Function)

        ' No .html report landed in the store folder, so the aborted scan saved none.
        Assert.Empty(Directory.GetFiles(Path.Combine(m_Dir, "store"), "*.html"))
    End Sub

    <Fact>
    Public Sub Job06_ReportOpensAtOnceAndFromTheReportCell()
        ' With OpenEachReport on, each report opens as soon as the scan has finished.
        SaveSetting("DranoNia", "OlAttachmScanner", "OpenEachReport", "1")
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha")})
        Dim strLink As String = Nothing

        Press(objModule.sbtnRunAddIn,
              Function(frm)
                  Assert.Equal(Res.txtCheckDone & Res.txtResultsInBrowser, frm.lblHint.Text)
                  strLink = CType(frm.dgvFiles.Rows(0).Tag, VirusTotalNet.Results.ScanResult).Permalink
                  ' RaiseOn calls the grid's protected OnCellContentClick for row 0's report cell,
                  ' as a mouse click would, which opens the report a second time.
                  RaiseOn(frm.dgvFiles, "OnCellContentClick", New DataGridViewCellEventArgs(frm.colReport.Index, 0))
                  Return True
              End Function)

        ' Opened(2) collects two openings. Both are the same link: once when the scan ended and
        ' once from the cell.
        Assert.Equal({strLink, strLink}, Opened(2))
    End Sub

    <Fact>
    Public Sub Job08_OptionsSaveSwitchLanguageAndOpenTheLogFolder()
        SaveSetting("DranoNia", "OlAttachmScanner", "DoProto", "1")
        Dim objModule As AddinModule = StartHost({})

        Press(objModule.rbtnOptions,
              Function(frm)
                  ' Opened from the Options button, the dialog drops the main page and selects the
                  ' options tab.
                  Assert.False(frm.regMain.TabPages.Contains(frm.pgMain))
                  Assert.Same(frm.pgOptions, frm.regMain.SelectedTab)
                  frm.cbOpenEachReport.Checked = True
                  ' Index 1 is the language that the saved LangCode "en-US" and CurrLang "1"
                  ' reflect below. The dialog's own captions switch at once, before Done is
                  ' pressed.
                  frm.ucCommOptions.cboLanguage.SelectedIndex = 1
                  Assert.Equal("Done", frm.btnDone.Text)
                  Assert.Equal("Options", frm.pgOptions.Text)
                  frm.ucCommOptions.btnExplorerLOG.PerformClick()
                  Return True
              End Function)

        ' The settings are written once the dialog has closed.
        Assert.Equal("1", GetSetting("DranoNia", "OlAttachmScanner", "OpenEachReport", ""))
        Assert.Equal("en-US", GetSetting("DranoNia", "OlAttachmScanner", "LangCode", ""))
        Assert.Equal("1", GetSetting("DranoNia", "OlAttachmScanner", "CurrLang", ""))
        Assert.Equal("Options", objModule.rbtnOptions.Caption)
        Assert.Equal("Check with VirusTotal", objModule.rbtnVTScanner.Caption)
        ' The host reads the captions again once the click has returned.
        Dim arrButtons As Button() = m_Host.Controls.OfType(Of FlowLayoutPanel)().SelectMany(Function(p) p.Controls.OfType(Of Button)()).ToArray()
        ' The host rereads captions through BeginInvoke after the click returns, so the window's
        ' buttons must be polled rather than read at once.
        WaitFor(Function() arrButtons.Any(Function(b) b.Text = "Options") AndAlso arrButtons.Any(Function(b) b.Text = "Check with VirusTotal"))
        ' "Folder" starts explorer.exe with the log's folder; its stand-in hands it to xdg-open.
        Assert.Equal(SubSlash(AppDataPath()), Assert.Single(Opened(1)))
    End Sub

    <Fact>
    Public Sub Job10_InfoHelpLicenceAndLinks()
        Dim objModule As AddinModule = StartHost({})

        ' Press returns the texts of the message boxes shown; Info shows exactly one, and it
        ' contains the version.
        Assert.Contains(txtVers, Assert.Single(Press(objModule.rbtnInfo)))
        ' Help and the VirusTotal link open URLs, which are counted with those from the logo and
        ' link label below.
        Press(objModule.rbtnHelp)
        Press(objModule.rbtnVTLink)
        Dim lstBoxes As List(Of String) = Press(objModule.rbtnOptions,
              Function(frm)
                  ' frm.Tag tracks progress: Nothing on the first tick, "clicked" while the
                  ' licence box is pending, and "done" once that modal box has returned. Only then
                  ' does the callback end the wait.
                  If frm.Tag IsNot Nothing Then Return frm.Tag = "done"
                  frm.Tag = "clicked"
                  RaiseOn(frm.picLogo, "OnClick", EventArgs.Empty)
                  RaiseOn(frm.lblLink, "OnClick", EventArgs.Empty)
                  ' The licence box is modal: opened after this tick, handled by the next ones.
                  frm.BeginInvoke(New Action(Sub()
                                                 frm.btnLicense.PerformClick()
                                                 frm.Tag = "done"
                                             End Sub))
                  Return False
              End Function)

        ' The single box collected is the licence box, which names the free version.
        Assert.Contains("kostenlose Version", Assert.Single(lstBoxes))
        ' Each URL goes to its own xdg-open process, so they arrive in any order.
        Assert.Equal({"http://www.vendor.example/hilfe#ol-attscanner",
                      "http://www.vendor.example/katalog#outlook",
                      "https://www.virustotal.com/de/about/terms-of-service/",
                      "https://www.virustotal.com/de/about/terms-of-service/"}, Opened(4).OrderBy(Function(s) s))
    End Sub

    <Theory>
    <InlineData(0, 1)>
    <InlineData(1, 2)>
    Public Sub Job11_ClosingTheHostShutsDown(intBehavior As Integer, intRuns As Integer)
        ' DoProto is on so that each shutdown run writes its caret rule into the log.
        SaveSetting("DranoNia", "OlAttachmScanner", "DoProto", "1")
        Dim objModule As AddinModule = StartHost({})
        ' The log is closed and deleted, so only entries written by the shutdown are counted.
        CloseLOG()
        File.Delete(AppDataPath() & LOGFile)
        ' With behaviour 1, the host raises Quit on each ADXOutlookAppEvents before
        ' AddinBeginShutdown. That gives 0 → one shutdown run and 1 → two.
        objModule.OutlookShutdownBehavior = intBehavior
        ' The licensed state is set by hand so the test can check that the shutdown resets it to
        ' the free version.
        GratisVers = False
        LICInfos.strMaintenanceEnd = "2030-01-01"

        m_Host.Close()

        ' After shutdown, the log handle is closed and the ribbon reference released.
        Assert.Null(fsLOG)
        Assert.Null(MyRibbon)
        Assert.True(GratisVers)
        Assert.Null(LICInfos.strMaintenanceEnd)
        ' Each run of the shut-down writes one rule of carets before closing the log.
        Assert.Equal(intRuns, ReadLog().Split(New String() {StrDup(75, "^")}, StringSplitOptions.None).Length - 1)
    End Sub

End Class
