Option Strict Off
Option Explicit On

Public Module modLicense

#Region "Public declarations"

    Public Structure LICInfo
        Public strCreationTime As String
        Public strMaintenanceEnd As String
    End Structure

    ''' <summary>
    ''' Stays empty for the free version.
    ''' </summary>
    Public LICInfos As LICInfo

    Public GratisVers As Boolean = True

#End Region


#Region "Licence procedures"

    ''' <summary>
    ''' Hands the licence file LICFile in AppDataPath to the vendor's verification. Only a
    ''' verified file makes a licensed version; a missing or refused one leaves the free version.
    ''' </summary>
    Public Sub InitLICChecker()
        Dim strLicFile As String = AppDataPath() & LICFile

        ResetLICChecker()
        Try
            If Not IO.File.Exists(strLicFile) Then
                WriteLOG("InitLICChecker: " & IIf(CurrLang = 0, "keine Lizenzdatei, kostenlose Version", "no licence file, free version"))
                Exit Sub
            End If

            If Licensing.LicenseVerifier.Verify(strLicFile, txtProdCodeSingle) Then
                GratisVers = False
                ' The licence counts from the date of its file.
                LICInfos.strCreationTime = IO.File.GetLastWriteTime(strLicFile).ToString("s")
            Else
                WriteLOG("InitLICChecker: " & IIf(CurrLang = 0, "Lizenzdatei abgelehnt, kostenlose Version", "licence file refused, free version"))
            End If
        Catch ex As Exception
            WriteLOG("! InitLICChecker: " & ex.Message)
        End Try
    End Sub


    Public Sub ResetLICChecker()
        GratisVers = True
        LICInfos = New LICInfo
    End Sub


    Public Sub ShowLICDialog(objOwner As IWin32Window, TopMost As Boolean)
        Dim strText As String

        GetTitleText()
        If GratisVers Then
            strText = IIf(CurrLang = 0, "Sie verwenden die kostenlose Version des ", "You are using the free version of the ") & txtTitel & "." & vbCrLf & vbCrLf & _
                      IIf(CurrLang = 0, "Lizenzdatei: ", "Licence file: ") & AppDataPath() & LICFile
        Else
            strText = IIf(CurrLang = 0, "Lizenzierte Version, Lizenz vom ", "Licensed version, licence of ") & LICInfos.strCreationTime
        End If
        MsgBoxInfo(strText, "", 0, objOwner, "", TopMost)
    End Sub

#End Region

End Module
