' The add-in's globals (DoProto, CurrLang, the log handle) are shared by the whole process, so
' the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestEnv

    Friend Const Missing As String = "(missing)"

    ''' <summary>
    ''' Sends the add-in's application data (log and licence file) to a private folder; Mono
    ''' takes the application data folder from XDG_CONFIG_HOME.
    ''' </summary>
    Friend Sub UsePrivateAppData()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "NorreVia.Tests"))
    End Sub

    ''' <summary>Puts a setting back as read before (Missing: it was not there).</summary>
    Friend Sub RestoreSetting(strKey As String, strValue As String)
        If strValue = Missing Then
            DeleteSetting("DranoNia", "OlAttachmScanner", strKey)
        Else
            SaveSetting("DranoNia", "OlAttachmScanner", strKey, strValue)
        End If
    End Sub

    ''' <summary>Closes the add-in's log and returns what it holds.</summary>
    Friend Function ReadLog() As String
        CloseLOG()
        Return File.ReadAllText(AppDataPath() & LOGFile)
    End Function

    ''' <summary>Pumps the message queue until blnCond holds; fails after 30 s.</summary>
    Friend Sub WaitFor(blnCond As Func(Of Boolean))
        Dim dtEnd As DateTime = Now.AddSeconds(30)
        While Not blnCond() AndAlso Now < dtEnd
            Application.DoEvents()
            Threading.Thread.Sleep(10)
        End While
        Assert.True(blnCond(), "timed out")
    End Sub

    ''' <summary>Raises a control's protected On... event method, as a mouse click would.</summary>
    Friend Sub RaiseOn(ctl As Control, strMethod As String, e As EventArgs)
        ctl.GetType().GetMethod(strMethod, Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Public,
                                Nothing, New Type() {e.GetType()}, Nothing).Invoke(ctl, New Object() {e})
    End Sub

End Module
