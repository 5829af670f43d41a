' The modules under test keep their state (the language, the log path) for the whole run, and
' parallel runs under Mono were seen to abort the test host.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Setup shared by the tests.
''' </summary>
Module TestSetup

    ''' <summary>
    ''' Pins a non-Italian UI culture before Strings.Init, so the expected English texts do not
    ''' depend on the machine's language.
    ''' </summary>
    Sub InitEnglish()
        CultureInfo.CurrentUICulture = CultureInfo.InvariantCulture
        Strings.Init()
    End Sub

End Module
