''' <summary>
''' Tests WriteLOG's rules on a fresh log kept in a private application data folder. The constructor
''' points the folder there, closes any open log and deletes the file. Dispose closes the log again
''' and restores the process-wide DoProto read when the instance was made. Because xUnit creates a
''' new instance per test, every test starts on an empty log. An "!" error entry is written even
''' with logging off, "del" empties the log, "^" and "-" become rules of 75 and 30 characters (the
''' caret rule followed by an extra line break), and mail addresses are replaced by a placeholder.
''' </summary>
Public Class LogTests
    Implements IDisposable

    Private ReadOnly m_DoProto As Boolean = DoProto
    Private ReadOnly m_LogFile As String

    Public Sub New()
        UsePrivateAppData()
        m_LogFile = AppDataPath() & LOGFile
        CloseLOG()
        File.Delete(m_LogFile)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        CloseLOG()
        DoProto = m_DoProto
    End Sub

    <Fact>
    Public Sub WritesOnlyWithLoggingOnExceptErrorLines()
        DoProto = False
        WriteLOG("quiet entry")
        WriteLOG("! error entry")
        DoProto = True
        WriteLOG("logged entry")

        Dim strLog As String = ReadLog()
        Assert.DoesNotContain("quiet entry", strLog)
        Assert.Contains("! error entry", strLog)
        Assert.Contains("logged entry", strLog)
    End Sub

    <Fact>
    Public Sub DelClearsTheLogWithoutWritingItself()
        DoProto = True
        WriteLOG("old entry")
        WriteLOG("del")
        WriteLOG("new entry")

        Dim arrLines As String() = ReadLog().Split(New String() {Environment.NewLine}, StringSplitOptions.RemoveEmptyEntries)
        Assert.Single(arrLines)
        Assert.EndsWith(" - new entry", arrLines(0))
    End Sub

    <Fact>
    Public Sub CaretAndDashBecomeRules()
        DoProto = True
        WriteLOG("^")
        WriteLOG("-")

        Dim strLog As String = ReadLog()
        Assert.Contains(" - " & StrDup(75, "^") & vbCrLf & Environment.NewLine, strLog)
        Assert.Contains(" - " & StrDup(30, "-") & Environment.NewLine, strLog)
        Assert.DoesNotContain(StrDup(31, "-"), strLog)
    End Sub

    <Fact>
    Public Sub AnonymisesMailAddresses()
        DoProto = True
        WriteLOG("mail from max.muster@example.com")

        Dim strLog As String = ReadLog()
        Assert.Contains("mail from user@provider.tld", strLog)
        Assert.DoesNotContain("example.com", strLog)
    End Sub

End Class
