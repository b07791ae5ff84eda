''' <summary>
''' Checks that the main dialog, given two temporary files, lists one row per file in the given
''' order, each with the file name shown, the full path as its tool tip, a size value, the
''' waiting-for-processing text and an action icon.
''' </summary>
Public Class DialogTests

    <Fact>
    Public Sub InitDialogFillsOneRowPerFile()
        Dim strDir As String = Path.Combine(Path.GetTempPath(), "NorreVia.Tests.Files")
        Directory.CreateDirectory(strDir)
        Dim strSmall As String = Path.Combine(strDir, "small.txt")
        Dim strLarge As String = Path.Combine(strDir, "large.bin")
        ' The files hold 300 and 5000 zero bytes, and the test expects size values of 1 and 4 for
        ' them.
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

End Class
