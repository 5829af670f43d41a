''' <summary>
''' The program's start: sets up the strings, the log, the temp folders and the .p7m association.
''' </summary>
Module Program

    ''' <summary>
    ''' Strings.Init runs first, because the log and temp folder names come from its dictionaries.
    ''' The later steps catch and log their own errors, so a failed one does not stop the next.
    ''' </summary>
    Sub Main()
        Strings.Init()
        LogUtils.Initialize()
        TempUtils.CleanupTempOnStartup()
        FileAssociations.EnsureFileAssociations()
        LogUtils.Log(Strings.GetString("LogAppReady"))
    End Sub

End Module
