Public Class DialogTests

    <Fact>
    Public Sub InitDialogFillsOneRowPerFile()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "NorreVia.Tests.Files")
        Directory.CreateDirectory(strDir)
        Dim strSmall As String = Path.Combine(strDir, "small.txt")
        Dim strLarge As String = Path.Combine(strDir, "large.bin")
        File.WriteAllBytes(strSmall, New Byte(299) {})
        File.WriteAllBytes(strLarge, New Byte(4999) {})

        Using frm As New frmMain
            frm.InitDialog(New ArrayList From {strSmall, strLarge})

            Assert.Equal(2, frm.dgvFiles.Rows.Count)
            Dim rowSmall As DataGridViewRow = frm.dgvFiles.Rows(0)
            Assert.Equal("small.txt", rowSmall.Cells(frm.colFilename.Index).Value)
            Assert.Equal(strSmall, rowSmall.Cells(frm.colFilename.Index).ToolTipText)
            Assert.Equal(1, CInt(rowSmall.Cells(frm.colFileSize.Index).Value))
            Assert.Equal(4, CInt(frm.dgvFiles.Rows(1).Cells(frm.colFileSize.Index).Value))
            Assert.Equal(Global.NorreVia.My.Resources.AddInResources.ActionWaitProcessing, rowSmall.Cells(frm.colAction.Index).Value)
            Assert.NotNull(rowSmall.Cells(frm.colActionIcon.Index).Value)
        End Using
    End Sub

    <Fact>
    Public Sub LanguageSwitchSavesSettingsAndRaisesEvent()
        Dim strOldLangCode As String = GetSetting("DranoNia", "OlAttachmScanner", "LangCode", Missing)
        Dim strOldCurrLang As String = GetSetting("DranoNia", "OlAttachmScanner", "CurrLang", Missing)
        Dim intCurrLang As Integer = CurrLang
        Dim strLangCode As String = LangCode
        Dim strRaised As String = Nothing
        Try
            CurrLang = 0
            Using uc As New ucCommonOptions
                AddHandler uc.ucCO_LanguageChanged, Sub(strLang As String) strRaised = strLang
                uc.cboLanguage.SelectedIndex = 1
            End Using

            Assert.Equal("en-US", strRaised)
            Assert.Equal(1, CurrLang)
            Assert.Equal("en-US", LangCode)
            Assert.Equal("en-US", GetSetting("DranoNia", "OlAttachmScanner", "LangCode", ""))
            Assert.Equal("1", GetSetting("DranoNia", "OlAttachmScanner", "CurrLang", ""))
        Finally
            RestoreSetting("LangCode", strOldLangCode)
            RestoreSetting("CurrLang", strOldCurrLang)
            CurrLang = intCurrLang
            LangCode = strLangCode
        End Try
    End Sub

End Class
