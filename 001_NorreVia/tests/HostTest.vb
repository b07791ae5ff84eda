''' <summary>
''' Starts the add-in in the Outlook host as Outlook does, in a private world: application data,
''' TEMP, VirusTotal store, an xdg-open that notes what it is asked to open (the Explorer stand-in,
''' also on PATH, hands folders to it), and the settings
''' German with logging and "open each report" off. Dispose closes the host (the add-in shuts
''' down) and puts the settings, globals, culture and environment back.
''' </summary>
Public MustInherit Class HostTest
    Implements IDisposable

    Private Shared ReadOnly s_Keys As String() = {"LangCode", "CurrLang", "DoProto", "OpenEachReport"}
    Private Shared ReadOnly s_Vars As String() = {"PATH", "TEMP", "VIRUSTOTAL_STORE", "VIRUSTOTAL_REQUESTS_PER_MINUTE"}
    Private ReadOnly m_Settings As New Dictionary(Of String, String)
    Private ReadOnly m_Vars As New Dictionary(Of String, String)
    Private ReadOnly m_Context As Threading.SynchronizationContext = Threading.SynchronizationContext.Current
    Private ReadOnly m_UICulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentUICulture
    Private ReadOnly m_Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
    Private ReadOnly m_Globals As Object() = {CurrLang, LangCode, DoProto}
    Protected ReadOnly m_Dir As String = Path.Combine(Path.GetTempPath(), "NorreVia.Tests.Host", Guid.NewGuid().ToString("N"))
    Protected m_Host As OutlookHost.Host
    ''' <summary>The Result the licence worker completed with.</summary>
    Protected m_LicResult As Object

    Protected Sub New()
        UsePrivateAppData()
        For Each strKey In s_Keys
            m_Settings(strKey) = GetSetting("DranoNia", "OlAttachmScanner", strKey, Missing)
            SaveSetting("DranoNia", "OlAttachmScanner", strKey, If(strKey = "LangCode", "de-DE", "0"))
        Next
        For Each strVar In s_Vars
            m_Vars(strVar) = Environment.GetEnvironmentVariable(strVar)
        Next
        Dim strBin As String = Path.Combine(m_Dir, "bin")
        Directory.CreateDirectory(strBin)
        File.WriteAllText(Path.Combine(strBin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & Path.Combine(m_Dir, "opened.txt") & "'" & vbLf)
        Process.Start("chmod", "+x " & Path.Combine(strBin, "xdg-open")).WaitForExit()
        Environment.SetEnvironmentVariable("PATH", strBin & Path.PathSeparator & Path.GetDirectoryName(GetType(Explorer).Assembly.Location) & Path.PathSeparator & m_Vars("PATH"))
        Environment.SetEnvironmentVariable("TEMP", Path.Combine(m_Dir, "temp"))
        Environment.SetEnvironmentVariable("VIRUSTOTAL_STORE", Directory.CreateDirectory(Path.Combine(m_Dir, "store")).FullName)
        Environment.SetEnvironmentVariable("VIRUSTOTAL_REQUESTS_PER_MINUTE", "1000")
        ' The add-in's background worker and awaits report back through the UI thread's queue.
        Threading.SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_Host IsNot Nothing AndAlso Not m_Host.IsDisposed Then m_Host.Close()
        For Each strKey In s_Keys
            RestoreSetting(strKey, m_Settings(strKey))
        Next
        For Each strVar In s_Vars
            Environment.SetEnvironmentVariable(strVar, m_Vars(strVar))
        Next
        CurrLang = m_Globals(0)
        LangCode = m_Globals(1)
        DoProto = m_Globals(2)
        Threading.Thread.CurrentThread.CurrentUICulture = m_UICulture
        Threading.Thread.CurrentThread.CurrentCulture = m_Culture
        Threading.SynchronizationContext.SetSynchronizationContext(m_Context)
        Try
            Directory.Delete(m_Dir, True)
        Catch
        End Try
    End Sub

    Protected Function MakeFile(strName As String, strText As String) As String
        Dim strPath As String = Path.Combine(m_Dir, "files", strName)
        Directory.CreateDirectory(Path.GetDirectoryName(strPath))
        File.WriteAllText(strPath, strText)
        Return strPath
    End Function

    ''' <summary>Makes the host with a selected item and shows it; returns once the licence
    ''' worker has completed.</summary>
    Protected Function StartHost(arrFiles As String(), Optional strMessageClass As String = "IPM.Note", Optional blnNoSelection As Boolean = False) As AddinModule
        m_Host = New OutlookHost.Host(GetType(AddinModule).Assembly.Location, arrFiles, strMessageClass, blnNoSelection)
        Dim objModule As AddinModule = CType(m_Host.AddinModule, AddinModule)
        Dim blnDone As Boolean = False
        AddHandler objModule.bgwInitLICChecker.RunWorkerCompleted, Sub(sender, e)
                                                                       m_LicResult = e.Result
                                                                       blnDone = True
                                                                   End Sub
        m_Host.Show()
        WaitFor(Function() blnDone)
        Return objModule
    End Function

    ''' <summary>What the fake xdg-open was asked to open, in order.</summary>
    Protected Function Opened(intCount As Integer) As String()
        Dim strFile As String = Path.Combine(m_Dir, "opened.txt")
        WaitFor(Function() File.Exists(strFile) AndAlso File.ReadAllLines(strFile).Length >= intCount)
        Return File.ReadAllLines(strFile)
    End Function

    ''' <summary>Fails when the label cuts its text off, as Mono's AutoSize with a MaximumSize
    ''' does: it must be as high as its text wrapped at its width.</summary>
    Protected Shared Sub AssertShowsWhole(lbl As Label)
        Assert.True(lbl.Height >= lbl.GetPreferredSize(New Drawing.Size(lbl.Width, 0)).Height, "cut off: " & lbl.Text)
    End Sub

    ''' <summary>
    ''' Presses a ribbon button as the host does and handles the modal dialogs it opens, every
    ''' 100 ms: a message box has its text checked whole, noted (returned) and is closed; the add-in's dialog gets
    ''' its check started (its Activated event needs a window manager), and once the check has
    ''' stopped (done, or waiting out the rate limit) it goes to onMain until that returns True,
    ''' then it is closed. A failure, or a dialog still open after 30 s, closes every dialog and
    ''' fails the test.
    ''' </summary>
    Protected Function Press(objBtn As AddinExpress.MSO.ADXRibbonButton, Optional onMain As Func(Of frmMain, Boolean) = Nothing, Optional objContext As Object = Nothing) As List(Of String)
        Dim lstBoxes As New List(Of String), exFault As Exception = Nothing, frmStarted As frmMain = Nothing
        Dim dtEnd As DateTime = Now.AddSeconds(30)
        Using tmr As New Timer With {.Interval = 100}
            AddHandler tmr.Tick,
                Sub()
                    Dim arrOpen As Form() = Application.OpenForms.Cast(Of Form)().Where(Function(f) Not TypeOf f Is OutlookHost.Host).ToArray()
                    Try
                        If Now > dtEnd Then Throw New TimeoutException("dialog left open: " & String.Join(", ", arrOpen.Select(Function(f) f.Text)))
                        If arrOpen.Length = 0 Then Return
                        Dim frm As frmMain = TryCast(arrOpen.Last(), frmMain)
                        If frm Is Nothing Then
                            For Each lbl In arrOpen.Last().Controls.OfType(Of Label)()
                                AssertShowsWhole(lbl)
                            Next
                            lstBoxes.Add(String.Join(vbLf, arrOpen.Last().Controls.OfType(Of Label)().Select(Function(l) l.Text)))
                            arrOpen.Last().Close()
                        ElseIf frm IsNot frmStarted Then
                            frmStarted = frm
                            frm.CheckFiles()
                        ElseIf (frm.btnAbort.Visible OrElse Not frm.pbStatus.Visible) AndAlso (onMain Is Nothing OrElse onMain(frm)) Then
                            frm.Close()
                        End If
                    Catch ex As Exception
                        tmr.Stop()
                        exFault = ex
                        For Each frmOpen In arrOpen.Reverse()
                            frmOpen.Close()
                        Next
                    End Try
                End Sub
            tmr.Start()
            m_Host.Click(objBtn, If(objContext, m_Host.Explorer))
        End Using
        If exFault IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(exFault).Throw()
        Return lstBoxes
    End Function

End Class
