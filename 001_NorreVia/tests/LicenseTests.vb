''' <summary>
''' Writes a licence file the checker refuses, marks the globals as licensed, and runs
''' InitLICChecker directly. It expects the free version back with creation time and maintenance end
''' empty, and deletes the file even if an assertion fails.
''' </summary>
Public Class LicenseTests

    <Fact>
    Public Sub RefusedLicenceFileLeavesTheFreeVersion()
        UsePrivateAppData()
        Dim strLicFile As String = AppDataPath() & LICFile
        File.WriteAllText(strLicFile, "licence")
        Try
            GratisVers = False
            LICInfos.strMaintenanceEnd = "2030-01-01"

            InitLICChecker()

            Assert.True(GratisVers)
            Assert.True(String.IsNullOrEmpty(LICInfos.strCreationTime))
            Assert.True(String.IsNullOrEmpty(LICInfos.strMaintenanceEnd))
        Finally
            File.Delete(strLicFile)
        End Try
    End Sub

End Class
