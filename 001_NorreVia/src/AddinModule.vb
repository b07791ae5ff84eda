' Runs an Outlook add-in that puts attachment-scan buttons on a ribbon tab and on the attachment
' context menus. It saves the chosen mail attachments under per-attachment temp folders and passes
' the saved paths to frmMain. The constructor applies the stored language to the thread before
' designer setup, and initialization loads logging and language settings into shared module state.
' Once startup completes, a background worker reads licence data and derives a maintenance end
' date, which then starts an automatic update client. Shutdown stops that client, resets the
' licence checker and closes the log.
Option Strict Off
Option Explicit On

Imports AddinExpress.MSO
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Threading

Imports NorreVia.modOlAttachmScanner
Imports NorreVia.modOBVATOSubs
Imports NorreVia.modLicense
Imports NorreVia.modWriteLog
Imports NorreVia.modWinForms
Imports NorreVia.modMsgBoxExInpBoxEx

<Runtime.InteropServices.GuidAttribute("1D28B43B-A364-46E8-AC74-C3D5913C875D"), Runtime.InteropServices.ProgIdAttribute("NorreVia.AddinModule")> _
Public Class AddinModule
    Inherits ADXAddinModule
#Region " Component Designer generated code "
    Private components As System.ComponentModel.IContainer
    ''' <summary>
    ''' Creates the component container on first request, so designer components and callers share
    ''' one instance.
    ''' </summary>
    Public Overrides Function GetContainer() As System.ComponentModel.IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        Return components
    End Function
   ''' <summary>
   ''' Called during COM registration of the assembly; it hands the type to the add-in framework's
   ''' own registration.
   ''' </summary>
   <System.Runtime.InteropServices.ComRegisterFunctionAttribute()> Public Shared Sub AddinRegister(ByVal t As Type)
        ADXRegister(t)
    End Sub
   <System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> Public Shared Sub AddinUnregister(ByVal t As Type)
        ADXUnregister(t)
    End Sub
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub
    ''' <summary>
    ''' Returns the framework's running module instance, cast to this class.
    ''' </summary>
    Public Shared ReadOnly Property CurrentInstance() As AddinModule
        Get
            Return CType(ADXAddinModule.CurrentInstance, AddinModule)
        End Get
    End Property
    ''' <summary>
    ''' Returns the host application typed for Outlook; Option Strict Off lets the host object be
    ''' returned without an explicit cast.
    ''' </summary>
    Public ReadOnly Property OutlookApp() As Outlook._Application
        Get
            Return HostApplication
        End Get
    End Property
#End Region


    ''' <summary>
    ''' Runs on a worker thread and returns the date that StartAutoUpdate later receives through
    ''' e.Result. A date that can't be parsed is swallowed and leaves the default DateTime in place.
    ''' </summary>
    Private Sub bgwInitLICChecker_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwInitLICChecker.DoWork
        Dim strCreationTime As DateTime = New DateTime()
        Dim strLastMainTime As DateTime = New DateTime()

        ' Licence data must be loaded before LICInfos is read below.
        InitLICChecker()

        If Not String.IsNullOrEmpty(LICInfos.strCreationTime) Then
            Try
                strCreationTime = DateTime.Parse(LICInfos.strCreationTime)
            Catch ex As Exception
            End Try
        End If

        ' The free version gets DateTime.MaxValue, so its maintenance end never falls in the past.
        If GratisVers Then
            strLastMainTime = DateTime.MaxValue
        Else
            ' A stored maintenance end wins. If it is present but unparsable, the result stays the
            ' default DateTime and does not fall back to creation plus one year.
            If Not String.IsNullOrEmpty(LICInfos.strMaintenanceEnd) Then
                Try
                    strLastMainTime = DateTime.Parse(LICInfos.strMaintenanceEnd)
                Catch ex As Exception
                End Try
            Else
                ' With no maintenance end, a parsed creation time gives one year later, so
                ' creation on the 10th of a month yields the 10th of that month a year on. Without
                ' a parsed creation time the result is the default DateTime.
                If strCreationTime <> New DateTime() Then
                    strLastMainTime = strCreationTime.AddYears(1)
                Else
                    strLastMainTime = New DateTime()
                End If
            End If
        End If

        e.Result = strLastMainTime
    End Sub
    Private Sub bgwInitLICChecker_RunWorkerCompleted(ByVal sender As Object, ByVal e As System.ComponentModel.RunWorkerCompletedEventArgs) Handles bgwInitLICChecker.RunWorkerCompleted
        ' The update client is made on the add-in's own thread, where its timer ticks and its
        ' windows can be shown; a client that fails to load is only logged.
        Try
            ' If DoWork threw, reading e.Result rethrows that error, and the Catch below logs it
            ' instead of starting the client. Option Strict Off converts the Object result to
            ' DateTime here.
            StartAutoUpdate(e.Result)
        Catch ex As Exception
            WriteLOG("! bgwInitLICChecker_RunWorkerCompleted: " & ex.Message, False, 0)
        End Try
    End Sub
    ''' <summary>
    ''' Builds the update client from the host kind, display name, assembly path and version, a
    ''' settings key, the maintenance end date and an AutoUpdate folder under AppDataPath, then
    ''' starts its automatic mode.
    ''' </summary>
    Private Sub StartAutoUpdate(ByVal strLastMainTime As DateTime)
        gobjAutoUpdate = New DranoNia.AutoUpdate.Controller.ServerClient(
         DranoNia.AutoUpdate.Controller.ServerClient.OfficeApplicationNames.Outlook, "DranoNia Anhang-Scanner",
         Reflection.Assembly.GetExecutingAssembly.Location, "ol-attscanner",
         Reflection.Assembly.GetExecutingAssembly.GetName.Version,
          "HKEY_CURRENT_USER\Software\VB and VBA Program Settings\DranoNia\OlAttachmScanner", strLastMainTime,
          System.IO.Path.Combine(AppDataPath(), "AutoUpdate"))

        gobjAutoUpdate.StartAutomatic()

    End Sub
    ''' <summary>
    ''' With On Error Resume Next, any failing statement is skipped and initialization goes on, so a
    ''' missing setting or log failure does not stop the add-in loading.
    ''' </summary>
    Private Sub AddinModule_AddinInitialize(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AddinInitialize
        On Error Resume Next
        Dim strTemp As String = ""

        gobjApplication = Me.OutlookApp
        gobjOutlook = Me.OutlookApp
        gstrProgID = GetProgID()
        gobjAssy = System.Reflection.Assembly.GetExecutingAssembly
        ' A HostBitness of 0 yields "/32 Bit"; any other value yields "/64 Bit".
        gstrOffBitness = IIf(Me.HostBitness = 0, "/32 Bit", "/64 Bit")

        strTemp = AppDataPath()

        strTemp = GetSetting("DranoNia", "OlAttachmScanner", "CurrLang", "0")
        ' Val turns a non-numeric stored value into 0, the same as the default.
        CurrLang = Val(strTemp)
        strTemp = GetSetting("DranoNia", "OlAttachmScanner", "DoProto", "0")
        ' Logging is on only when the stored value is exactly "1".
        DoProto = strTemp = "1"

        WriteLOG("Startup: " & My.Application.Info.ProductName & " " & _
        My.Application.Info.Version.ToString & ", " & Application.ProductName & " " & _
        Application.ProductVersion, False, 0)
        GetTitleText()
    End Sub
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AddinStartupComplete
        On Error Resume Next
        ' Licence checking runs off the UI thread so Outlook startup isn't held up.
        Me.bgwInitLICChecker.RunWorkerAsync()
    End Sub
    ''' <summary>
    ''' Also invoked directly from the Quit handler. On Error Resume Next lets later steps run even
    ''' when gobjAutoUpdate is still Nothing because the worker has not finished.
    ''' </summary>
    Private Sub AddinModule_AddinBeginShutdown(ByVal sender As Object, ByVal e As EventArgs) Handles Me.AddinBeginShutdown
        On Error Resume Next

        gobjAutoUpdate.StopAutomatic()

        ResetLICChecker()

        MyRibbon = Nothing

        ' Writes a closing marker, then the log is closed, so nothing may be logged after this
        ' point.
        WriteLOG("^", False, 0)

        CloseLOG()

        gobjOutlook = Nothing
        gobjApplication = Nothing
        gobjAssy = Nothing

        ' Forces a collection after the Outlook references are dropped, so their wrappers can be
        ' released before the host exits.
        GC.Collect()
    End Sub
    Private Sub AddinModule_OnRibbonBeforeLoad(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXRibbonBeforeLoadEventArgs) Handles Me.OnRibbonBeforeLoad
        On Error Resume Next
        ' The tab and group are marked Shared. Both the "shared:" and ":shared" forms of that
        ' prefix in the ribbon XML are renamed to OBVATO.
        e.Xml = Replace(e.Xml, "shared:", "OBVATO:")
        e.Xml = Replace(e.Xml, ":shared", ":OBVATO")
    End Sub
    Private Sub AddinModule_OnRibbonLoaded(ByVal sender As Object, ByVal ribbon As AddinExpress.MSO.IRibbonUI) Handles Me.OnRibbonLoaded
        MyRibbon = ribbon
    End Sub
    Private Sub adxOutlookEvents_Quit(ByVal sender As Object, ByVal e As System.EventArgs) Handles adxOutlookEvents.Quit
        ' The cleanup runs at Quit only when the shutdown behavior setting is 1; otherwise it is
        ' left to AddinBeginShutdown.
        If Me.OutlookShutdownBehavior = 1 Then AddinModule_AddinBeginShutdown(Me, Nothing)
    End Sub
    Private Sub AddinModule_OnRibbonBeforeCreate(ByVal sender As Object, ByVal ribbonId As String) Handles MyBase.OnRibbonBeforeCreate
        ' Attaches rcmVTScanner to the attachment context menus of the explorer, a mail being read
        ' and a mail being composed.
        rcmVTScanner.ContextMenuNames.Add("Outlook.Explorer.ContextMenuAttachments")
        rcmVTScanner.ContextMenuNames.Add("Outlook.Mail.Read.ContextMenuAttachments")
        rcmVTScanner.ContextMenuNames.Add("Outlook.Mail.Compose.ContextMenuAttachments")
    End Sub
    Private Sub rbtnHelp_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnHelp.OnClick
        ShowHelp()
    End Sub
    Private Sub rbtnInfo_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnInfo.OnClick
        ShowInfo("", "")
    End Sub
    Private Sub rbtnOptions_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnOptions.OnClick
        Dim strCurrLang As String = LangCode
        Dim strTemp As String

        On Error Resume Next
        ' The culture is set before frmMain is built so that the form loads its resources in the
        ' current language.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)
        DoEvents()

        ' DoEvents lets the wait cursor paint before the form is constructed.
        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        Dim objFrmMain As New frmMain
        With objFrmMain
            ShowHideTabPage(.regMain, .pgMain, False, 0)
            .regMain.SelectedTab = .pgOptions
            .ShowDialog()
            .Dispose()
        End With

        objFrmMain = Nothing

        ' Reads the language saved by the dialog, with the same "de-DE" default as the
        ' constructor, and compares it with the code in effect before the dialog opened.
        strTemp = GetSetting("DranoNia", "OlAttachmScanner", "LangCode", "de-DE")
        If strTemp <> strCurrLang Then
            Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
            My.Application.ChangeUICulture(LangCode)
            My.Application.ChangeCulture(LangCode)
            MyRibbon.Invalidate()

            adxOBVATORibbonTab.Invalidate()
            adxOBVATORibbonGroupAttScnr.Invalidate()

            ' Ribbon captions were applied once at construction, so the resources are applied
            ' again in the current culture and pushed into the tab, group and context menu.
            Dim resources As New System.ComponentModel.ComponentResourceManager(Me.GetType())
            resources.ApplyResources(Me, "$this")

            SwitchRibbonLanguage(Me.adxOBVATORibbonTab, resources)
            SwitchRibbonLanguage(Me.adxOBVATORibbonGroupAttScnr, resources)
            SwitchRibbonContextMenu(Me.rcmVTScanner, resources)
        End If

        DoEvents()
        Cursor.Current = Cursors.Default
        DoEvents()
    End Sub
    ''' <summary>
    ''' Returns the full path of the saved copy, or "" when the path is rejected, the save fails or
    ''' any error occurs. Errors are reported to the user here, so callers only test for "". For
    ''' example, index 3 and name "report.pdf" give %TEMP%\VTScanner\3\report.pdf.
    ''' </summary>
    Private Function SaveAttachment(ByRef Att As Outlook.Attachment) As String
        Dim strDirectory As String = ""
        Dim strName As String = ""

        Try
            ' GetFileName drops any directory part of the attachment name, so only the bare
            ' name is placed under %TEMP%\VTScanner\<position>. The attachment's position in its
            ' item gives each one a folder of its own, so two attachments of the same name don't
            ' overwrite each other.
            strName = IO.Path.GetFileName(Att.FileName)
            strDirectory = Environ("TEMP")
            strDirectory = AddSlash(AddSlash(strDirectory) & "VTScanner") & Att.Index
            CreatePathDirs(strDirectory)
            ' GetFullPath resolves "." and ".." segments. The result must start with the base
            ' folder, which carries a trailing separator so that a sibling such as
            ' "VTScanner\12" does not match "VTScanner\1". It must also be longer than the base. A
            ' file name of ".." resolves to the VTScanner folder and fails the prefix test, and an
            ' empty name resolves to the base folder and fails the length test.
            Dim strBaseDir As String = IO.Path.GetFullPath(AddSlash(strDirectory))
            strName = IO.Path.GetFullPath(AddSlash(strDirectory) & strName)
            If Not strName.StartsWith(strBaseDir, StringComparison.OrdinalIgnoreCase) OrElse _
               strName.Length = strBaseDir.Length Then
                ' The rejected name goes to the Catch below, which shows the access error and
                ' returns "".
                Throw New IO.IOException(Att.FileName)
            End If

            Att.SaveAsFile(strName)

            If Not IO.File.Exists(strName) Then
                ' Button 1 is the delete option. Deleting also requires a yes to the follow-up
                ' question, and Att.Delete removes the attachment from its item.
                Dim lngAns As Integer = MsgBoxEx(My.Resources.AddInResources.ErrCantSaveAttachment, _
                                        New Object() {My.Resources.AddInResources.btnDeleteAttachment, _
                                                      "OK"}, _
                                        eIcons.vbStop, _
                                        1, 1, False, "", "", "", -1, -1, 0, Nothing, False, False, False)
                If lngAns = 1 Then
                    If MsgBoxJN(String.Format(My.Resources.AddInResources.AskDeleteAttachment, _
                                              Att.FileName), _
                                eIcons.vbQuestion, "") Then
                        Att.Delete()
                        Return ""
                    End If
                End If
                ' Kept or not, the attachment has no saved copy to scan.
                Return ""
            End If
            Return strName
        Catch ex As Exception
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrAccessingAttachment, vbCrLf & vbCrLf & ex.Message & vbCrLf & vbCrLf) & _
                        My.Resources.AddInResources.ErrCantCheck, "", "", False)
            Return ""
        End Try
    End Function
    ''' <summary>
    ''' Handles the context-menu button. Only the first attachment in the selection is saved, and
    ''' the dialog opens even when its list is empty.
    ''' </summary>
    Private Sub rbtnVTScanner_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnVTScanner.OnClick
        Dim strName As String = ""
        Dim ArrFiles As ArrayList = New ArrayList

        ' Option Strict Off lets the Object context be assigned to AttachmentSelection without a
        ' cast. Outlook collections start at 1, so Item(1) is the first entry.
        Dim objAttSelect As Outlook.AttachmentSelection = control.Context
        Dim objAttach As Outlook.Attachment = objAttSelect.Item(1) 'Zeigt auf die erste Anlage
        strName = SaveAttachment(objAttach)
        If strName <> "" Then ArrFiles.Add(strName)

        Dim objfrmMain As New frmMain
        With objfrmMain
            .InitDialog(ArrFiles)
            .ShowDialog()
            .Dispose()
        End With
        objfrmMain = Nothing

        objAttach = Nothing
        objAttSelect = Nothing
    End Sub
    ''' <summary>
    ''' One handler serves both the split button and its menu entry. The culture is set first so
    ''' that its messages appear in the current language.
    ''' </summary>
    Private Sub sbtnrbtnRunAddIn_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles sbtnRunAddIn.OnClick, rbtnRunAddIn.OnClick
        Dim strName As String = ""
        Dim ArrFiles As ArrayList = New ArrayList
        Dim objOLMail As Outlook.MailItem = Nothing
        Dim objAttach As Outlook.Attachment = Nothing

        System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        Try
            ' A missing or empty selection only beeps. With no active explorer, the access throws
            ' and is reported by the Catch.
            If gobjOutlook.ActiveExplorer.Selection Is Nothing Then
                Beep()
                Exit Sub
            Else
                If gobjOutlook.ActiveExplorer.Selection.Count = 0 Then
                    Beep()
                    Exit Sub
                End If
            End If
            ' StartsWith also accepts derived classes such as "IPM.Note.SMIME". Only the first
            ' selected item is checked and used.
            If Not gobjOutlook.ActiveExplorer.Selection.Item(1).MessageClass.ToString.StartsWith("IPM.Note") Then
                MsgBoxError(My.Resources.AddInResources.ErrNoMail, "", "", False)
                Exit Sub
            End If

            objOLMail = gobjOutlook.ActiveExplorer.Selection.Item(1)

            If objOLMail.Attachments.Count = 0 Then
                MsgBoxError(My.Resources.AddInResources.ErrNoAttachments, "", "", False)
            Else
                ' Every attachment is saved under the VTScanner folder, each in a folder of its
                ' own. Attachments that fail to save are left out, and the dialog still opens
                ' with whatever list remains.
                For Each objAttach In objOLMail.Attachments
                    strName = SaveAttachment(objAttach)
                    If strName <> "" Then ArrFiles.Add(strName)
                Next
                Dim objfrmMain As New frmMain
                With objfrmMain
                    .InitDialog(ArrFiles)
                    .ShowDialog()
                    .Dispose()
                End With
                objfrmMain = Nothing
            End If

            DoEvents()
        Catch ex As Exception
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrAccessingMail, ex.Message), "", "", False)
        Finally
            objOLMail = Nothing
        End Try
    End Sub
    Private Sub rbtnVTLink_OnClick(ByVal sender As Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnVTLink.OnClick
        ' The first two letters of LangCode, such as "de" from "de-DE", pick the language folder
        ' of the service's terms page, which opens maximized.
        Dim strLang As String = Microsoft.VisualBasic.Left(LangCode, 2)

        runURL("https://www.virustotal.com/" & strLang & "/about/terms-of-service/", _
               ProcessWindowStyle.Maximized, False)
    End Sub

    ''' <summary>
    ''' Language settings are read before InitializeComponent because ApplyResources uses the
    ''' thread's UI culture, so the ribbon captions load in that language.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        Application.EnableVisualStyles()

        ' Option Strict Off converts the stored string to CurrLang's type.
        CurrLang = GetSetting("DranoNia", "OlAttachmScanner", "CurrLang", "0")
        LangCode = GetSetting("DranoNia", "OlAttachmScanner", "LangCode", "de-DE")
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        'This call is required by the Component Designer.
        InitializeComponent()

    End Sub


    'Required by the Component Designer
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Designer components are disposed only on an explicit Dispose; the base class is disposed
        ' in every case.
        Try
            If disposing Then
                If Not components Is Nothing Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'NOTE: The following procedure is required by the COM Component Designer
    'It can be modified using the COM Component Designer.  Do not modify it
    'using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.rcmVTScanner = New AddinExpress.MSO.ADXRibbonContextMenu(Me.components)
        Me.rcmSep1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.rbtnVTScanner = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.adxOutlookEvents = New AddinExpress.MSO.ADXOutlookAppEvents(Me.components)
        Me.bgwInitLICChecker = New System.ComponentModel.BackgroundWorker
        Me.adxOBVATORibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.adxOBVATORibbonGroupAttScnr = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.sbtnRunAddIn = New AddinExpress.MSO.ADXRibbonSplitButton(Me.components)
        Me.AdxRibbonMenu1 = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnRunAddIn = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonMenuSeparator1 = New AddinExpress.MSO.ADXRibbonMenuSeparator(Me.components)
        Me.rbtnInfo = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnHelp = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnOptions = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rSep1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.rbtnVTLink = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rcmVTScanner.Controls.Add(Me.rcmSep1)
        Me.rcmVTScanner.Controls.Add(Me.rbtnVTScanner)
        Me.rcmVTScanner.Ribbons = CType(16777219, AddinExpress.MSO.ADXRibbons)
        Me.rcmSep1.Id = "rcmSep1"
        Me.rcmSep1.Ribbons = CType(16777219, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnVTScanner, "rbtnVTScanner")
        Me.rbtnVTScanner.Glyph = My.Resources.Resources.VirusScan_16
        Me.rbtnVTScanner.Id = "rbtnVTScanner"
        Me.rbtnVTScanner.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnVTScanner.Ribbons = CType(16777219, AddinExpress.MSO.ADXRibbons)
        Me.bgwInitLICChecker.WorkerReportsProgress = True
        resources.ApplyResources(Me.adxOBVATORibbonTab, "adxOBVATORibbonTab")
        Me.adxOBVATORibbonTab.Controls.Add(Me.adxOBVATORibbonGroupAttScnr)
        Me.adxOBVATORibbonTab.Id = "DranoNia"
        Me.adxOBVATORibbonTab.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.adxOBVATORibbonTab.Shared = True
        resources.ApplyResources(Me.adxOBVATORibbonGroupAttScnr, "adxOBVATORibbonGroupAttScnr")
        Me.adxOBVATORibbonGroupAttScnr.Controls.Add(Me.sbtnRunAddIn)
        Me.adxOBVATORibbonGroupAttScnr.Controls.Add(Me.rSep1)
        Me.adxOBVATORibbonGroupAttScnr.Controls.Add(Me.rbtnVTLink)
        Me.adxOBVATORibbonGroupAttScnr.Id = "adxOBVATORibbonGroupAttScnr"
        Me.adxOBVATORibbonGroupAttScnr.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.adxOBVATORibbonGroupAttScnr.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.adxOBVATORibbonGroupAttScnr.Shared = True
        resources.ApplyResources(Me.sbtnRunAddIn, "sbtnRunAddIn")
        Me.sbtnRunAddIn.Controls.Add(Me.AdxRibbonMenu1)
        Me.sbtnRunAddIn.Glyph = My.Resources.Resources.VirusScan
        Me.sbtnRunAddIn.Id = "sbtnRunAddIn"
        Me.sbtnRunAddIn.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.sbtnRunAddIn.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.sbtnRunAddIn.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnRunAddIn)
        Me.AdxRibbonMenu1.Controls.Add(Me.AdxRibbonMenuSeparator1)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnInfo)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnHelp)
        Me.AdxRibbonMenu1.Controls.Add(Me.rbtnOptions)
        Me.AdxRibbonMenu1.Id = "adxRibbonMenu_9965692cf6084d72ab2cc3ef8f94bc58"
        Me.AdxRibbonMenu1.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.AdxRibbonMenu1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonMenu1.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rbtnRunAddIn, "rbtnRunAddIn")
        Me.rbtnRunAddIn.Glyph = My.Resources.Resources.VirusScan
        Me.rbtnRunAddIn.Id = "rbtnRunAddIn"
        Me.rbtnRunAddIn.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnRunAddIn.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.rbtnRunAddIn.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        Me.AdxRibbonMenuSeparator1.Id = "adxRibbonMenuSeparator_c630941993104c3b9806c45ec949b423"
        Me.AdxRibbonMenuSeparator1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnInfo, "rbtnInfo")
        Me.rbtnInfo.Glyph = My.Resources.Resources.Info
        Me.rbtnInfo.Id = "rbtnInfo"
        Me.rbtnInfo.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnInfo.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.rbtnInfo.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rbtnHelp, "rbtnHelp")
        Me.rbtnHelp.Glyph = My.Resources.Resources.Help
        Me.rbtnHelp.Id = "rbtnHelp"
        Me.rbtnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnHelp.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.rbtnHelp.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me.rbtnOptions, "rbtnOptions")
        Me.rbtnOptions.Glyph = My.Resources.Resources.Options
        Me.rbtnOptions.Id = "rbtnOptions"
        Me.rbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOptions.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.rbtnOptions.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        Me.rSep1.Id = "rSep1"
        Me.rSep1.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnVTLink, "rbtnVTLink")
        Me.rbtnVTLink.Glyph = resources.GetObject("rbtnVTLink.Glyph")
        Me.rbtnVTLink.Id = "rbtnVTLink"
        Me.rbtnVTLink.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnVTLink.Ribbons = CType(16777217, AddinExpress.MSO.ADXRibbons)
        Me.rbtnVTLink.Size = AddinExpress.MSO.ADXRibbonXControlSize.Large
        resources.ApplyResources(Me, "$this")
        Me.Namespace = "DranoNiaAddIns"
        Me.SupportedApps = CType(4, AddinExpress.MSO.ADXOfficeHostApp)

    End Sub
    ''' <summary>
    ''' Context menu holding rbtnVTScanner; the menus it attaches to are added in
    ''' OnRibbonBeforeCreate.
    ''' </summary>
    Friend WithEvents rcmVTScanner As AddinExpress.MSO.ADXRibbonContextMenu
    Friend WithEvents rcmSep1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents rbtnVTScanner As AddinExpress.MSO.ADXRibbonButton
    ''' <summary>
    ''' Supplies the Quit event that can run the shutdown cleanup early.
    ''' </summary>
    Private WithEvents adxOutlookEvents As AddinExpress.MSO.ADXOutlookAppEvents
    ''' <summary>
    ''' Background worker whose DoWork computes the maintenance date and whose completion starts the
    ''' update client.
    ''' </summary>
    Friend WithEvents bgwInitLICChecker As System.ComponentModel.BackgroundWorker
    Friend WithEvents adxOBVATORibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents adxOBVATORibbonGroupAttScnr As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents sbtnRunAddIn As AddinExpress.MSO.ADXRibbonSplitButton
    Friend WithEvents AdxRibbonMenu1 As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents rbtnRunAddIn As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonMenuSeparator1 As AddinExpress.MSO.ADXRibbonMenuSeparator
    Friend WithEvents rbtnInfo As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnHelp As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnOptions As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnVTLink As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rSep1 As AddinExpress.MSO.ADXRibbonSeparator

End Class
