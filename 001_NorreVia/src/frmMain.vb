' Lists a set of files in a grid and checks each one against VirusTotal. Each file is hashed with
' MD5 and looked up by that hash; a file with no report is uploaded for scanning, and the returned
' report or scan result is kept in the row's Tag, from which its permalink is later opened in the
' browser. InitDialog must fill the grid before the form is first activated, because Activated
' starts CheckFiles once, after HandleCreated has built the engine. A rate-limit reply shows
' btnAbort, which CheckFiles reads as a signal to stop and arm tmrWait; the tick hides btnAbort
' and runs CheckFiles again.
Imports System.Globalization
Imports System.Threading
Imports System.Threading.Tasks
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ApplicationServices
Imports Microsoft.VisualBasic.CallType
Imports Microsoft.VisualBasic.Constants
Imports Microsoft.VisualBasic.ErrObject
Imports Microsoft.VisualBasic.FileIO
Imports Microsoft.VisualBasic.Strings
Imports Microsoft.Win32
Imports System.Windows.Forms
Imports DranoNia.Logging
Imports DranoNia.VBASubsAndFuncs
Imports VirusTotalNet
Imports VirusTotalNet.ResponseCodes
Imports VirusTotalNet.Results

Public Class frmMain

#Region "Variables"
    ''' <summary>
    ''' True while Load applies the saved option, so cbOpenEachReport_CheckedChanged does not write
    ''' back the value it just read.
    ''' </summary>
    Dim Startup As Boolean = True
    ''' <summary>
    ''' Lets Activated start the check only once; it is also set when the engine cannot be created,
    ''' so no check ever runs in that case.
    ''' </summary>
    Dim InitDone As Boolean = False
    ''' <summary>
    ''' Reset at the start of each CheckFiles pass; the rate-limit wait is measured from it, so a
    ''' stopped pass waits out the rest of a 60-second window.
    ''' </summary>
    Dim ScanStartTime As DateTime = Nothing

    ''' <summary>
    ''' Created in HandleCreated and released on closing; it stays Nothing if its construction
    ''' fails.
    ''' </summary>
    Dim VTScanner As VirusTotal
#End Region

#Region "Form Events"

    Private Sub frmMain_HandleCreated(sender As Object, e As EventArgs) Handles Me.HandleCreated
        ' Under On Error Resume Next a failing constructor sets Err instead of throwing, so Err is
        ' tested right after the call.
        On Error Resume Next

        VTScanner = New VirusTotal(MyAPIKey)

        ' On failure the grid and progress bar are hidden and InitDone is set, so Activated never
        ' calls CheckFiles without an engine.
        If Err.Number <> 0 Then
            MsgBoxError("Error initializing VirusTotal Engine: " & Err.Description, "", "", False)
            pbStatus.Visible = False
            dgvFiles.Visible = False
            lblHint.Text = ""
            InitDone = True
            Exit Sub
        End If

        'Use HTTPS instead of HTTP
        VTScanner.UseTLS = True

    End Sub

    Private Sub frmMain_Activated(sender As Object, e As EventArgs) Handles Me.Activated
        ' Activated fires each time the form regains focus; the flag limits the check to the first
        ' activation.
        If InitDone Then Exit Sub

        InitDone = True

        CheckFiles()
    End Sub

    Private Sub frmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        VTScanner = Nothing
    End Sub

    Private Sub frmMain_Load(sender As Object, e As EventArgs) Handles Me.Load
        On Error Resume Next

        Startup = True

        'Set Form Style attributes, functions are in modWinForms
        SetFormOptics(Me, True, Nothing, False)

        ' Only a stored "1" checks the box; a missing value falls back to "0", leaving it
        ' unchecked.
        Dim strOpenEachReport As String = GetSetting("DranoNia", "OlAttachmScanner", "OpenEachReport", "0")
        cbOpenEachReport.Checked = (strOpenEachReport = "1")

        Me.ActiveControl = btnDone
        btnDone.Focus()

        Startup = False
    End Sub

#End Region

#Region "Userdefined Functions"

    ''' <summary>
    ''' Adds one row per path, in list order, keeping the full path in the filename cell's
    ''' ToolTipText; ReportExists, UploadFile and CheckFiles read the file to work on from there. An
    ''' exception, such as a missing file, is logged and ends the loop, leaving rows already added
    ''' in place.
    ''' </summary>
    Public Sub InitDialog(ByVal arrFiles As ArrayList)
        Dim rowIndex As Int32 = 0
        Dim FileSize As Int32 = 0
        Dim strFile As String = ""
        Dim ThisRow As DataGridViewRow = Nothing

        Try
            With dgvFiles
                .Rows.Clear()

                For Each strFile In arrFiles
                    'Add new row and make handy
                    rowIndex = .Rows.Add()
                    ThisRow = .Rows(rowIndex)
                    ThisRow.Height = 33

                    'Add columns
                    With ThisRow

                        'Set fileicons
                        Dim objIcon As Icon = Icon.ExtractAssociatedIcon(strFile)
                        Dim exIcon As Bitmap = objIcon.ToBitmap()

                        .Cells(colFileIcon.Index).Value = ScaleImage(exIcon, 24, 24)
                        ' The cell holds the scaled copy; the icon and its bitmap are released here.
                        exIcon.Dispose()
                        objIcon.Dispose()

                        'Set Filename
                        .Cells(colFilename.Index).Value = FilenameOnly(strFile)
                        .Cells(colFilename.Index).ToolTipText = strFile

                        'Set filesizing
                        Dim objFileInfo As IO.FileInfo = New IO.FileInfo(strFile)
                        ' Integer division gives whole kilobytes, with 1 as the floor: 500 bytes
                        ' gives 0 and is shown as 1, 2,500 bytes gives 2.
                        FileSize = CInt(objFileInfo.Length \ 1024)
                        If FileSize < 1 Then FileSize = 1
                        .Cells(colFileSize.Index).Value = FileSize

                        'Set Statuses
                        .Cells(colActionIcon.Index).Value = My.Resources.Pending_20
                        .Cells(colAction.Index).Value = My.Resources.AddInResources.ActionWaitProcessing

                        'Add View Report link
                        .Cells(colReport.Index).Value = My.Resources.OpenReport_20

                    End With
                Next
            End With

        Catch ex As Exception
            WriteLOG("! InitDialog: " & ex.Message, False, 0)
        End Try

    End Sub

    ''' <summary>
    ''' The Tag holds a FileReport set by ReportExists or a ScanResult set by UploadFile; with
    ''' Nothing or any other value, no browser opens.
    ''' </summary>
    Public Sub OpenReportInBrowser(ByVal r As DataGridViewRow)
        'Open Report on Browser
        Try
            'OpenLink in Browser
            If TypeOf r.Tag Is VirusTotalNet.Results.FileReport Then
                runURL(CType(r.Tag, VirusTotalNet.Results.FileReport).Permalink, ProcessWindowStyle.Maximized, False)
            ElseIf TypeOf r.Tag Is VirusTotalNet.Results.ScanResult Then
                runURL(CType(r.Tag, VirusTotalNet.Results.ScanResult).Permalink, ProcessWindowStyle.Maximized, False)
            End If
        Catch ex As Exception
            WriteLOG("! OpenReportInBrowser: " & ex.Message, False, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Marks the row running and then done, opening the browser only when the option is checked;
    ''' False comes back only when one of these steps throws.
    ''' </summary>
    Public Function ShowReport(ByVal r As DataGridViewRow) As Boolean

        Try
            'Action has started
            SetActionRunning(r, My.Resources.AddInResources.txtReportFound)

            'Open Report on Browser
            If cbOpenEachReport.Checked Then OpenReportInBrowser(r)

            'Set action as done
            SetActionDone(r, My.Resources.AddInResources.txtDone, True)

            'Return success
            Return True

        Catch ex As Exception
            WriteLOG("! ShowReport: " & ex.Message, False, 0)

            Return False

        End Try

    End Function

#End Region

#Region "Control Events"

    Private Sub picLogo_Click(sender As Object, e As EventArgs) Handles picLogo.Click
        ' The application name, lower-cased, becomes the fragment of the catalogue address.
        runURL("http://www.vendor.example/katalog#" & LCase(GetApplicationName()), ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As EventArgs) Handles btnInfo.Click
        ShowInfo("", "")
    End Sub

    Private Sub btnLicense_Click(sender As Object, e As EventArgs) Handles btnLicense.Click
        On Error Resume Next
        ' Any error raised by the license dialog is ignored.
        ShowLICDialog(Me, False)
    End Sub

    Private Sub btnDone_Click(sender As Object, e As EventArgs) Handles btnDone.Click
        On Error Resume Next

        Me.Close()
    End Sub

    ''' <summary>
    ''' Sets only the icon and the action text; the results column is left as it was.
    ''' </summary>
    Public Sub SetActionRunning(ByVal r As DataGridViewRow, ByVal actionText As String)
        Try
            With r
                .Cells(colActionIcon.Index).Value = My.Resources.Running_20
                .Cells(colAction.Index).Value = actionText
            End With
        Catch ex As Exception
            WriteLOG("! SetActionRunning: " & ex.Message, False, 0)
        End Try
    End Sub

    ''' <summary>
    ''' Writes the outcome into the results column, not the action column, so the action text set
    ''' while running stays visible beside it.
    ''' </summary>
    Public Sub SetActionDone(ByVal r As DataGridViewRow, ByVal actionText As String, ByVal IsOK As Boolean)
        Try
            With r
                If IsOK Then
                    .Cells(colActionIcon.Index).Value = My.Resources.Ok_20
                Else
                    .Cells(colActionIcon.Index).Value = My.Resources.Error_20
                End If
                ' Wraps the text in parentheses, e.g. "Done" is shown as "(Done)".
                .Cells(colResults.Index).Value = "(" & actionText & ")"
            End With
        Catch ex As Exception
            WriteLOG("! SetActionDone: " & ex.Message, False, 0)
        End Try
    End Sub

    Private Sub ucCommOptions_Load(sender As Object, e As EventArgs) Handles ucCommOptions.Load
    End Sub

    Private Sub ucCommOptions_ucCO_LanguageChanged(ByVal strLang As String) Handles ucCommOptions.ucCO_LanguageChanged
        On Error Resume Next

        Dim objResources As System.ComponentModel.ComponentResourceManager
        Dim objNewCulture As CultureInfo

        'complete form
        objNewCulture = New System.Globalization.CultureInfo(strLang)
        ' The UI culture of the current thread decides which localized resources ApplyResources
        ' loads, so it must be set before they are applied.
        Thread.CurrentThread.CurrentUICulture = objNewCulture
        objResources = New System.ComponentModel.ComponentResourceManager(Me.GetType())
        objResources.ApplyResources(Me, "$this")
        ' The form's own texts come from the "$this" entry above; the controls and their tooltips
        ' are switched here.
        SwitchControlsLanguage(Me, objResources, Me.ttForm)

    End Sub

    Private Sub lblLink_Click(sender As Object, e As EventArgs) Handles lblLink.Click

        ' The first two characters of LangCode select the language part of the path, e.g. "de-DE"
        ' gives "de".
        runURL("https://www.virustotal.com/" & Strings.Left(LangCode, 2) & "/about/terms-of-service/", ProcessWindowStyle.Maximized, False)

    End Sub

    Private Sub pbStatus_VisibleChanged(sender As Object, e As EventArgs) Handles pbStatus.VisibleChanged
        ' The terms link and the progress bar take turns, so the link shows only when no check is
        ' running or waiting.
        lblLink.Visible = (Not pbStatus.Visible)
    End Sub

    Private Sub cbOpenEachReport_CheckedChanged(sender As Object, e As EventArgs) Handles cbOpenEachReport.CheckedChanged
        ' Skips saving while Load sets the box from the stored value.
        If Startup Then Exit Sub

        ' Writes "1" or "0", the same values Load reads back.
        SaveSetting("DranoNia", "OlAttachmScanner", "OpenEachReport", IIf(cbOpenEachReport.Checked, "1", "0"))
    End Sub

    Private Sub dgvFiles_CellContentClick(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvFiles.CellContentClick

        Dim currentRow As DataGridViewRow = Nothing

        Try
            'Abort if user si clicking in the title row
            If e.RowIndex < 0 Or e.ColumnIndex <> colReport.Index Then
                Exit Sub
            End If

            'Get Row
            currentRow = dgvFiles.Rows(e.RowIndex)

            OpenReportInBrowser(currentRow)
        Catch ex As Exception
            WriteLOG("! dgvFiles_CellContentClick: " & ex.Message, False, 0)
        End Try

    End Sub

    Private Sub dgvFiles_CellMouseEnter(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvFiles.CellMouseEnter

        Try
            ' A header cell leaves the cursor as it is.
            If e.RowIndex = -1 Then Exit Sub
            If e.ColumnIndex = colReport.Index Then
                ' The sender is typed Object, so the grid's Cursor is set through late binding.
                sender.Cursor = Cursors.Hand
            Else
                sender.Cursor = Cursors.Default
            End If

        Catch ex As Exception
            WriteLOG("! dgvFiles_CellMouseEnter: " & ex.Message, False, 0)
        End Try

    End Sub

    Private Sub dgvFiles_CellMouseLeave(ByVal sender As Object, ByVal e As DataGridViewCellEventArgs) Handles dgvFiles.CellMouseLeave
        ' Restores the default cursor on leaving any cell, including the report column.
        sender.Cursor = Cursors.Default
    End Sub

    Private Sub picHint_Click(sender As Object, e As EventArgs) Handles picHint.Click
        Dim runningRow As DataGridViewRow
        ' Ctrl+click on the hint picture clears every stored result, so all files are checked
        ' again. The progress bar stays visible while a run, or its wait for the rate limit, is
        ' going on; only after that may a new run start, shown again by the progress bar.
        If My.Computer.Keyboard.CtrlKeyDown And Not pbStatus.Visible Then
            For Each runningRow In dgvFiles.Rows
                runningRow.Tag = Nothing
            Next

            pbStatus.Visible = True
            CheckFiles()
        End If

    End Sub

    Private Sub lblHint_Click(sender As Object, e As EventArgs) Handles lblHint.Click

    End Sub

    Private Sub lblHint_SizeChanged(sender As Object, e As EventArgs) Handles lblHint.SizeChanged
        ' Keeps btnAbort 10 pixels to the right of the hint label whenever the label's size
        ' changes with its text.
        btnAbort.Left = lblHint.Right + 10
    End Sub

#End Region

#Region "Async Functions"

    ''' <summary>
    ''' Hashes the file with MD5 and asks VirusTotal for a report by that hash. A present report is
    ''' stored in the Tag and gives True; NotPresent clears the Tag and gives False. A rate limit
    ''' shows the busy hint and btnAbort and gives False without changing the Tag, so callers tell
    ''' "not found" from "limited" only by btnAbort.Visible. Other errors are logged and also give
    ''' False.
    ''' </summary>
    Public Async Function ReportExists(ByVal r As DataGridViewRow) As Task(Of Boolean)

        Dim strFilePath As String = ""
        Dim strMD5Hash As String = ""
        Dim fileReport As FileReport = Nothing

        Try
            SetActionRunning(r, My.Resources.AddInResources.ActionCheckReport)

            strFilePath = r.Cells(colFilename.Index).ToolTipText
            strMD5Hash = FileHasher.GetMD5(strFilePath)
            ' Debug.Print writes only in debug builds.
            Debug.Print(strMD5Hash)

            Try
                fileReport = Await VTScanner.GetFileReportAsync(strMD5Hash)

            Catch ex As VirusTotalNet.Exceptions.RateLimitException
                picHint.Image = My.Resources.HintError_32
                lblHint.Text = My.Resources.AddInResources.HintVTBusy
                btnAbort.Visible = True
                Return False

            End Try

            If fileReport.ResponseCode = FileReportResponseCode.NotPresent Then
                r.Tag = Nothing
                SetActionDone(r, My.Resources.AddInResources.txtNotExisting, True)
                Return False
            End If

            r.Tag = fileReport
            SetActionDone(r, My.Resources.AddInResources.txtReportFound, True)
            Return True

        Catch ex As Exception
            WriteLOG("! ReportExists: " & ex.Message, False, 0)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Uploads the file for scanning and stores the ScanResult, which carries the permalink, in the
    ''' Tag. An Error response clears the Tag and marks the row with the error icon. A rate limit is
    ''' reported through btnAbort as in ReportExists, and other exceptions are logged; in both cases
    ''' False is returned.
    ''' </summary>
    Public Async Function UploadFile(ByVal r As DataGridViewRow) As Task(Of Boolean)

        'Upload file to VT for scanning
        Dim strFilePath As String = String.Empty
        Dim scanResult As ScanResult = Nothing

        Try

            SetActionRunning(r, My.Resources.AddInResources.ActionUpload)

            strFilePath = r.Cells(colFilename.Index).ToolTipText

            'Scan file:
            Dim scanFile As IO.FileInfo = New IO.FileInfo(strFilePath)
            Try
                scanResult = Await VTScanner.ScanFileAsync(scanFile)

            Catch ex As VirusTotalNet.Exceptions.RateLimitException
                picHint.Image = My.Resources.HintError_32
                lblHint.Text = My.Resources.AddInResources.HintVTBusy
                btnAbort.Visible = True
                Return False

            End Try

            'Verify return
            If scanResult.ResponseCode = ScanFileResponseCode.Error Then
                r.Tag = Nothing
                SetActionDone(r, My.Resources.AddInResources.txtUploadError, False)
                Return False
            End If

            r.Tag = scanResult
            SetActionDone(r, My.Resources.AddInResources.txtDone, True)
            Return True

        Catch ex As Exception
            WriteLOG("! UploadFile: " & ex.Message, False, 0)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Async Sub, so Activated, picHint and tmrWait start it without waiting; after each Await the
    ''' code resumes on the UI thread and updates controls directly. Rows are handled in grid order,
    ''' one at a time, and rows whose Tag is already set are skipped, so a new pass continues where
    ''' a rate limit stopped the previous one.
    ''' </summary>
    Public Async Sub CheckFiles()
        Dim FilePath As String = ""
        Dim strBody As String = ""

        Try
            ScanStartTime = Now

            With dgvFiles
                'Do all rows, one after the other
                For Each row As DataGridViewRow In .Rows

                    'Deselect any selected rows
                    .ClearSelection()

                    'Select handled row
                    row.Selected = True

                    'Check this file if needed
                    If row.Tag Is Nothing Then
                        FilePath = row.Cells(colFilename.Index).ToolTipText

                        picHint.Image = My.Resources.TechSupp_32
                        ' The file name is quoted and followed by a line break before it is placed
                        ' into the localized hint text.
                        lblHint.Text = String.Format(My.Resources.AddInResources.HintWait, "'" & FilenameOnly(FilePath) & "'" & vbNewLine)

                        'Check if file is already in VT:
                        'If yes, receive Permalink
                        'If not, upload file to VT for scanning
                        Dim fileFound As Boolean = Await ReportExists(row)
                        If fileFound Then
                            SetActionDone(row, My.Resources.AddInResources.txtReportFound, True)
                            If cbOpenEachReport.Checked Then OpenReportInBrowser(row)
                        Else
                            ' After a False look-up, a visible btnAbort means the rate limit was
                            ' hit, not that the file is unknown.
                            If btnAbort.Visible Then
                                'Rate limit reached => wait until a minute has passed since the start, then go on in tmrWait_Tick
                                With tmrWait
                                    Dim span As TimeSpan = Now - ScanStartTime
                                    Dim stopSeconds As Int32 = CInt(span.TotalSeconds)
                                    ' Example: a pass that started 45 seconds ago waits (60 - 45)
                                    ' * 1000 = 15000 ms; one that started 70 seconds ago gets
                                    ' Max(-10, 1) = 1, so 1000 ms.
                                    .Interval = Math.Max(60 - stopSeconds, 1) * 1000
                                    .Enabled = True
                                End With
                                ' Leaving the loop keeps the remaining rows' Tags at Nothing, so
                                ' the next pass picks them up.
                                Exit For
                            End If

                            ' An upload happens only after a look-up that found no report and hit
                            ' no limit.
                            Dim uploadSuccess As Boolean = Await UploadFile(row)

                            ' A failed upload has already been marked by UploadFile; the loop goes
                            ' on to the next row.
                            If uploadSuccess Then
                                Dim reportFound As Boolean = ShowReport(row)
                                If Not reportFound Then
                                    'Error ShowReport
                                    SetActionDone(row, My.Resources.AddInResources.ErrCantShowResults, False)
                                Else
                                    'Success => must have found results
                                    SetActionDone(row, "Anhang geprüft", True)
                                End If
                            End If

                        End If

                    End If
                Next

            End With

            ' A limit hit by the last row's upload leaves no look-up to start the wait: it starts here.
            If btnAbort.Visible And Not tmrWait.Enabled Then
                tmrWait.Interval = Math.Max(60 - CInt((Now - ScanStartTime).TotalSeconds), 1) * 1000
                tmrWait.Enabled = True
            End If

            ' The closing hint and the hidden progress bar appear only when no wait is pending;
            ' while waiting, the busy hint stays and the visible progress bar blocks a Ctrl+click
            ' restart.
            If Not btnAbort.Visible Then
                strBody = My.Resources.AddInResources.txtCheckDone
                If cbOpenEachReport.Checked Then
                    strBody = strBody & My.Resources.AddInResources.txtResultsInBrowser
                Else
                    strBody = strBody & My.Resources.AddInResources.txtResultsClickButton
                End If
                lblHint.Text = strBody

                ' Hiding the progress bar shows the terms link through pbStatus_VisibleChanged.
                pbStatus.Visible = False
            End If

        Catch ex As Exception
            WriteLOG("! CheckFiles: " & ex.Message, False, 0)
        End Try

    End Sub
#End Region

    Private Sub tmrWait_Tick(sender As Object, e As EventArgs) Handles tmrWait.Tick
        Try
            tmrWait.Stop()
            tmrWait.Enabled = False
            ' btnAbort must be hidden before the rerun, because CheckFiles treats a visible
            ' btnAbort as a rate-limit signal; hiding it also enables btnDone again.
            btnAbort.Visible = False

            CheckFiles()

        Catch ex As Exception
            WriteLOG("! tmrWait_Tick: " & ex.Message, False, 0)
        End Try

    End Sub

    ''' <summary>
    ''' Stops any pending wait and then closes the form through btnDone.
    ''' </summary>
    Private Sub btnAbort_Click(sender As Object, e As EventArgs) Handles btnAbort.Click
        Try
            tmrWait.Stop()
            tmrWait.Enabled = False

        Catch ex As Exception
            WriteLOG("! btnAbort_Click: " & ex.Message, False, 0)
        Finally
            ' btnDone is disabled while btnAbort is shown, and PerformClick raises no click on a
            ' disabled button, so it is enabled first.
            btnDone.Enabled = True
            btnDone.PerformClick()

        End Try

    End Sub

    Private Sub btnAbort_VisibleChanged(sender As Object, e As EventArgs) Handles btnAbort.VisibleChanged
        ' Keeps the form from being closed with Done while a rate-limit wait is pending.
        btnDone.Enabled = (Not btnAbort.Visible)

    End Sub
End Class
