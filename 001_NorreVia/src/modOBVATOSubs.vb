Option Strict Off
Option Explicit On

Public Module modOBVATOSubs

#Region "Public declarations"

    '   Host application (Outlook), set by AddinInitialize
    Public gobjApplication As Object
    Public gstrProgID As String = ""
    Public gobjAssy As System.Reflection.Assembly
    ''' <summary>
    ''' "/32 Bit" or "/64 Bit", appended to the host's name in the info box.
    ''' </summary>
    Public gstrOffBitness As String = ""

    ''' <summary>
    ''' 0 German, 1 English.
    ''' </summary>
    Public CurrLang As Integer = 0
    ''' <summary>
    ''' Culture name of the user interface ("de-DE" or "en-US").
    ''' </summary>
    Public LangCode As String = "de-DE"
    ''' <summary>
    ''' Logging switch; WriteLOG writes only "!" lines while it is False.
    ''' </summary>
    Public DoProto As Boolean = False

#End Region


#Region "Application related procedures"

    ''' <summary>
    ''' The ProgId Outlook loads the add-in by, read from the AddinModule class.
    ''' </summary>
    Public Function GetProgID() As String
        Dim objAttr As Runtime.InteropServices.ProgIdAttribute = Attribute.GetCustomAttribute(GetType(AddinModule), GetType(Runtime.InteropServices.ProgIdAttribute))
        If objAttr Is Nothing Then Return GetType(AddinModule).FullName
        Return objAttr.Value
    End Function

    ''' <summary>
    ''' The product's folder under the user's application data, made if missing; it ends in a
    ''' separator, so callers append file names.
    ''' </summary>
    Public Function AppDataPath() As String
        Dim strPath As String = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), txtApp, txtSect)
        CreatePathDirs(strPath)
        Return AddSlash(strPath)
    End Function

    ''' <summary>
    ''' Sets txtTitel, txtProgName and txtCmdBar for the current language.
    ''' </summary>
    Public Sub GetTitleText()
        If CurrLang = 0 Then
            txtTitel = txtTitel_0
            txtProgName = txtProgName_0
            txtCmdBar = txtCmdBar_0
        Else
            txtTitel = txtTitel_1
            txtProgName = txtProgName_1
            txtCmdBar = txtCmdBar_1
        End If
    End Sub

    Public Function GetApplicationName() As String
        Return gstrAppName
    End Function

    Public Sub ShowHelp()
        runURL("http://www.vendor.example/hilfe#" & txtProdCodeSingle, ProcessWindowStyle.Maximized, False)
    End Sub

    ''' <summary>
    ''' Shows product, version, build date and the host's bitness; strAddText is appended, and
    ''' strTitle replaces the title when given.
    ''' </summary>
    Public Sub ShowInfo(strAddText As String, strTitle As String)
        On Error Resume Next

        Dim strText As String
        GetTitleText()
        strText = txtTitel & " " & txtVers & vbCrLf & vbCrLf & _
            IIf(CurrLang = 0, "Erstellt am: ", "Build date: ") & BuildDate.ToShortDateString() & vbCrLf & _
            gstrAppName & gstrOffBitness
        If strAddText <> "" Then strText = strText & vbCrLf & vbCrLf & strAddText
        MsgBoxInfo(strText, strTitle, 0, Nothing, "", False)
    End Sub

    ''' <summary>
    ''' Opens a URL or file with the system's handler; with WaitForExit it waits for the
    ''' started process to end.
    ''' </summary>
    Public Sub runURL(strURL As String, WindowStyle As ProcessWindowStyle, WaitForExit As Boolean)
        Try
            Dim objInfo As New ProcessStartInfo(strURL)
            ' Mono hands a URL or document to no handler itself: on Linux the desktop's opener
            ' is started with it.
            If Environment.OSVersion.Platform = PlatformID.Unix Then objInfo = New ProcessStartInfo("xdg-open", """" & strURL & """")
            objInfo.UseShellExecute = True
            objInfo.WindowStyle = WindowStyle
            Dim objProc As Process = Process.Start(objInfo)
            If WaitForExit And Not (objProc Is Nothing) Then objProc.WaitForExit()
        Catch ex As Exception
            WriteLOG("! runURL: " & strURL & ": " & ex.Message)
        End Try
    End Sub

#End Region


#Region "Path and file procedures"

    Public Function AddSlash(strPath As String) As String
        If strPath.EndsWith(IO.Path.DirectorySeparatorChar) Then Return strPath
        Return strPath & IO.Path.DirectorySeparatorChar
    End Function

    Public Function SubSlash(strPath As String) As String
        If strPath.Length > 1 And strPath.EndsWith(IO.Path.DirectorySeparatorChar) Then Return strPath.Substring(0, strPath.Length - 1)
        Return strPath
    End Function

    Public Sub CreatePathDirs(strPath As String)
        Try
            IO.Directory.CreateDirectory(strPath)
        Catch ex As Exception
            WriteLOG("! CreatePathDirs: " & ex.Message)
        End Try
    End Sub

    Public Function FilenameOnly(strFile As String) As String
        Return IO.Path.GetFileName(strFile)
    End Function

#End Region


#Region "Misc"

    ''' <summary>
    ''' Plays a system sound by its name ("SystemAsterisk", …) or a wave file; with WaitForEnd
    ''' a file plays to its end before the call returns. intCount repeats it.
    ''' </summary>
    Public Sub PlayWave(strSound As String, intCount As Integer, WaitForEnd As Boolean)
        On Error Resume Next

        For i As Integer = 1 To Math.Max(intCount, 1)
            Select Case strSound
                Case "SystemAsterisk"
                    Media.SystemSounds.Asterisk.Play()
                Case "SystemExclamation"
                    Media.SystemSounds.Exclamation.Play()
                Case "SystemHand"
                    Media.SystemSounds.Hand.Play()
                Case "SystemQuestion"
                    Media.SystemSounds.Question.Play()
                Case Else
                    Using objPlayer As New Media.SoundPlayer(strSound)
                        If WaitForEnd Then
                            objPlayer.PlaySync()
                        Else
                            objPlayer.Play()
                        End If
                    End Using
            End Select
        Next
    End Sub

    Public Sub DoEvents()
        Application.DoEvents()
    End Sub

#End Region

End Module
