' Stands in for Windows Explorer (explorer.exe), the host program that the add-in starts to show a
' folder: it hands the folder it is given to the desktop's opener, xdg-open. Found on PATH (README).
'   explorer.exe "<folder>"
Public Module Explorer
    Public Sub Main(args As String())
        If args.Length = 0 Then Return
        Dim psi As New ProcessStartInfo("xdg-open", """" & args(0) & """")
        psi.UseShellExecute = False
        Process.Start(psi)
    End Sub
End Module
