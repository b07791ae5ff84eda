' Keeps one append-mode log file in the application data folder open through shared module-level
' stream fields and writes timestamped lines to it. WriteLOG opens the file on first use, masks
' e-mail addresses, and treats a few short messages as commands or separators. CloseLOG must run
' before the file is deleted or read back, and DeleteLOG and CopyLOG reopen it afterwards. The
' other routines flush pending output before passing the file to the clipboard, an editor or the
' explorer.
Option Strict Off
Option Explicit On

Imports System.IO
Imports VB = Microsoft.VisualBasic

Module modWriteLog

#Region "Public declarations"

    ''' <summary>
    ''' These two streams are shared by every routine here; fsLOG being Nothing is the test for a
    ''' closed log, so CloseLOG resets both together.
    ''' </summary>
    Public fsLOG As FileStream
    Public sLOG As StreamWriter

    Public DoAnonymizeEMailAddr As Boolean = True

#End Region


#Region "LOG related procedures"

    Public Sub OpenLOG()
        On Error Resume Next

        Dim strLogFile As String = AppDataPath() + LOGFile
        ' FileShare.ReadWrite lets other processes open the file while this stream holds it, which
        ' NotepadLOG relies on.
        fsLOG = New FileStream(strLogFile, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        sLOG = New StreamWriter(fsLOG)
        If Err.Number Then
            MsgBox("Error opening LOG: " + Err.Description, MsgBoxStyle.Critical, txtTitel)
        End If
    End Sub


    Public Function AnonymizeEMailAddress(anyText As String) As String
        Dim rePattern As String = "(\w[\w.-]+@)+\w[\w.-]+"
        Try
            ' Text without "@" skips the regex and is returned unchanged.
            If anyText.Contains("@") = False Then Return anyText
            Return System.Text.RegularExpressions.Regex.Replace(anyText, rePattern, "user@provider.tld")
        Catch ex As Exception
            WriteLOG("! AnonymizeEMailAddress: " & ex.Message)
            Return anyText
        End Try
    End Function


    Public Sub WriteLOG(strMsg As String, Optional WithFlush As Boolean = False, Optional LogLevel As Integer = 0)
        Dim bDebug As Boolean = True

        Try
            ' bDebug is fixed True, so lines starting with "!" are logged even when DoProto is
            ' off; every other line needs DoProto.
            If (strMsg.StartsWith("!") And bDebug) = True Then
                'carry on !
            Else
                If (DoProto = False) Then Exit Sub
            End If
            ' "del" is a command, not a message: it deletes the log quietly and leaves a fresh,
            ' empty one open.
            If strMsg = "del" Then
                DeleteLOG(True)
                Exit Sub
            End If

            If fsLOG Is Nothing Then OpenLOG()
            ' Example: "^" becomes 75 carets plus an extra line break, and "-" becomes 30 dashes.
            If strMsg = "^" Then
                strMsg = StrDup(75, "^") + vbCrLf
            ElseIf strMsg = "-" Or strMsg = "~" Then
                strMsg = StrDup(30, strMsg)
            End If
            If DoAnonymizeEMailAddr Then strMsg = AnonymizeEMailAddress(strMsg)
            sLOG.WriteLine(Format(Now, "General Date") & " - " & strMsg)
            ' Output is buffered, so lines starting with "!" are flushed at once and reach the
            ' file without waiting for CloseLOG.
            If (WithFlush = True Or strMsg.StartsWith("!") = True) Then sLOG.Flush()
        Catch ex As Exception
        End Try

    End Sub


    Public Sub CloseLOG()
        On Error Resume Next

        If fsLOG Is Nothing Then
            ''nix mehr
        Else
            ' The writer is flushed before the stream so its buffered text reaches the file.
            ' Setting both to Nothing makes the next WriteLOG reopen the log.
            sLOG.Flush()
            fsLOG.Flush()
            sLOG.Close()
            fsLOG.Close()
            sLOG.Dispose()
            sLOG = Nothing
            fsLOG.Dispose()
            fsLOG = Nothing
        End If

    End Sub


    '#############################################################################################
    Public Sub DeleteLOG(BeQuiet As Boolean)
        On Error Resume Next

        Dim slogfile As String = AppDataPath() + LOGFile
        Dim Answ As Boolean

        If Not File.Exists(slogfile) Then
            If BeQuiet = False Then MsgBoxError(IIf(CurrLang = 0, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "", False)
        Else
            If BeQuiet = False Then
                Answ = MsgBoxJN(IIf(CurrLang = 0, "LOG-Datei wirklich löschen?", "Really delete LOG file?") & vbCrLf & vbCrLf & slogfile, eIcons.vbQuestion, "")
                If Answ = False Then Exit Sub
            End If

            ' This process holds the file open, so it is closed before Kill. OpenLOG then creates
            ' an empty file.
            CloseLOG()
            Kill(slogfile)
            OpenLOG()

            If BeQuiet = False Then PlayWave("SystemAsterisk", 1, False)
        End If

    End Sub
    '#############################################################################################


    Public Sub CopyLOG()
        On Error Resume Next

        Dim strBuf As String
        ' Closing first writes buffered entries to disk, so the read sees every line logged so
        ' far.
        CloseLOG()

        Dim slogfile As String = AppDataPath() + LOGFile
        If Not File.Exists(slogfile) Then
            MsgBoxError(IIf(CurrLang = 0, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "", False)
        Else
            Dim fsLogIn As FileStream
            Dim sLogIn As StreamReader
            fsLogIn = New FileStream(slogfile, FileMode.Open, FileAccess.Read)
            sLogIn = New StreamReader(fsLogIn)
            strBuf = sLogIn.ReadToEnd()
            sLogIn.Close()
            ' The log is reopened before the clipboard step, so logging continues whether or not
            ' anything was copied.
            OpenLOG()
            If strBuf.Trim <> "" Then
                With My.Computer.Clipboard
                    .SetText(strBuf)
                End With
                MsgBoxInfo(IIf(CurrLang = 0, "Inhalt aus LOG-Datei wurde in Zwischenablage kopiert...", "Contents of LOG file copied to clipboard..."), "", 0, Nothing, "", False)
            Else
                MsgBoxError(IIf(CurrLang = 0, "Nichts protokolliert bislang!", "No entries lOGed so far!"), "", "", False)
            End If
        End If

    End Sub


    Public Sub NotepadLOG()
        On Error Resume Next

        Dim strFile As String = AppDataPath() + LOGFile
        If Not File.Exists(strFile) Then
            MsgBoxError(IIf(CurrLang = 0, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "", False)
        Else
            ' Flushing both lets the editor show current entries without closing the log.
            If Not (sLOG Is Nothing) Then sLOG.Flush()
            If Not (fsLOG Is Nothing) Then fsLOG.Flush()
            runURL(strFile, ProcessWindowStyle.Maximized, False)
        End If

    End Sub


    Public Sub ExplorerLOG()
        On Error Resume Next

        Dim strPath As String = AppDataPath()
        If Not File.Exists(strPath & LOGFile) Then
            MsgBoxError(IIf(CurrLang = 0, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "", False)
        Else
            If Not (sLOG Is Nothing) Then sLOG.Flush()
            If Not (fsLOG Is Nothing) Then fsLOG.Flush()
            ' This opens the containing folder, not the file, and the path is quoted so spaces
            ' survive.
            Shell("explorer.exe """ & SubSlash(strPath) & """", vbNormalFocus)
        End If

    End Sub

#End Region


End Module
