' The add-in's globals (DoProto, CurrLang, the log handle) are shared by the whole process, so
' the tests run one after another.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

Friend Module TestEnv

    ''' <summary>
    ''' Sends the add-in's application data (log and licence file) to a private folder; Mono
    ''' takes the application data folder from XDG_CONFIG_HOME.
    ''' </summary>
    Friend Sub UsePrivateAppData()
        Environment.SetEnvironmentVariable("XDG_CONFIG_HOME", Path.Combine(Path.GetTempPath(), "NorreVia.Tests"))
    End Sub

End Module
