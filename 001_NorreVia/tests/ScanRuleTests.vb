''' <summary>
''' The rules the scan rests on: what it refuses, and a file found again by its hash.
''' </summary>
Public Class ScanRuleTests
    Inherits HostTest

    ''' <summary>
    ''' No selection gives no message box at all, a selected appointment gives ErrNoMail, and a mail
    ''' without files gives ErrNoAttachments. No case opens the scan dialog.
    ''' </summary>
    <Theory>
    <InlineData(True, "IPM.Note", True, Nothing)>
    <InlineData(False, "IPM.Appointment", True, "ErrNoMail")>
    <InlineData(False, "IPM.Note", False, "ErrNoAttachments")>
    Public Sub ScanNeedsOneSelectedMailWithAttachments(blnNoSelection As Boolean, strClass As String, blnWithFile As Boolean, strMessage As String)
        Dim objModule As AddinModule = StartHost(If(blnWithFile, {MakeFile("a.txt", "alpha")}, {}), strClass, blnNoSelection)

        Dim lstBoxes As List(Of String) = Press(objModule.sbtnRunAddIn,
              Function(frm)
                  ' Throwing here fails the test as soon as any scan dialog appears.
                  Throw New Xunit.Sdk.XunitException("no scan expected")
              End Function)

        ' The expected box texts are looked up by resource key; a key of Nothing means no box may
        ' appear.
        Assert.Equal(If(strMessage Is Nothing, {}, {Res.ResourceManager.GetString(strMessage)}), lstBoxes)
    End Sub

    <Fact>
    Public Sub AttachmentNameClimbingOutOfTheScanFolderIsRefused()
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha"), MakeFile("b.bin", "beta")})
        ' Saving an attachment named ".." would leave its scan folder, so this one must be refused
        ' while the other is still scanned.
        m_Host.Mail.Attachments.Cast(Of Outlook.Attachment)().First().FileName = ".."

        Dim lstBoxes As List(Of String) = Press(objModule.sbtnRunAddIn,
              Function(frm)
                  Assert.Equal("b.bin", Assert.Single(frm.dgvFiles.Rows.Cast(Of DataGridViewRow)()).Cells(frm.colFilename.Index).Value)
                  Return True
              End Function)

        ' The refused name appears between two blank lines inside ErrAccessingAttachment, followed
        ' by ErrCantCheck, all in a single box.
        Assert.Equal(String.Format(Res.ErrAccessingAttachment, vbCrLf & vbCrLf & ".." & vbCrLf & vbCrLf) & Res.ErrCantCheck, Assert.Single(lstBoxes))
    End Sub

    <Fact>
    Public Sub FileScannedBeforeIsFoundByItsHash()
        Dim objModule As AddinModule = StartHost({MakeFile("a.txt", "alpha")})
        ' The first run uploads a.txt. The second run then finds the same content by its hash: the
        ' row shows ActionCheckReport and holds a FileReport instead of a ScanResult.
        Press(objModule.rbtnRunAddIn)

        Press(objModule.rbtnRunAddIn,
              Function(frm)
                  Dim r As DataGridViewRow = frm.dgvFiles.Rows(0)
                  Assert.Equal(Res.ActionCheckReport, r.Cells(frm.colAction.Index).Value)
                  Assert.True(File.Exists(New Uri(Assert.IsType(Of VirusTotalNet.Results.FileReport)(r.Tag).Permalink).LocalPath))
                  Return True
              End Function)
    End Sub

End Class
