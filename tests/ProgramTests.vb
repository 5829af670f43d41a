''' <summary>
''' Runs the real startup against the user's registry and the shared temp and log folders, then
''' checks what it left behind.
''' </summary>
Public Class ProgramTests

    <Fact>
    Public Sub Main_LogsStartAndReadyClearsTheDropsAndRegistersP7m()
        InitEnglish()
        ' A leftover file in the drag folder shows that Main's cleanup removes the folder even
        ' when it is not empty.
        Directory.CreateDirectory(TempUtils.DragTempDir)
        File.WriteAllText(Path.Combine(TempUtils.DragTempDir, "left.pdf"), "x")

        Program.Main()

        Dim lines = File.ReadAllLines(LogUtils.LogFilePath)
        ' Initialize writes the startup line and Main ends with the ready line, so they are the
        ' last two lines of the log.
        Assert.EndsWith(" Application startup", lines(lines.Length - 2))
        Assert.EndsWith(" Application ready", lines(lines.Length - 1))
        Assert.False(Directory.Exists(TempUtils.DragTempDir))
        Dim exe = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "unp7m.exe")
        ' The extension maps to the ProgID, and the ProgID gets a description, an open command
        ' with the quoted exe path and "%1", and the exe's first icon.
        Assert.Equal("unp7m.P7Mfile", ClassesValue(".p7m"))
        Assert.Equal("P7M signed file", ClassesValue("unp7m.P7Mfile"))
        Assert.Equal("""" & exe & """ ""%1""", ClassesValue("unp7m.P7Mfile\shell\open\command"))
        Assert.Equal(exe & ",0", ClassesValue("unp7m.P7Mfile\DefaultIcon"))
    End Sub

    <Fact>
    Public Sub EnsureFileAssociations_RewritesAValueThatDiffers()
        InitEnglish()
        ' Seeds a different ProgID so the check has a value to replace.
        Using key = Registry.CurrentUser.CreateSubKey("Software\Classes\.p7m")
            key.SetValue(String.Empty, "other.file")
        End Using

        ' True here marks a run that had to change a value.
        Assert.True(FileAssociations.EnsureFileAssociations())
        Assert.Equal("unp7m.P7Mfile", ClassesValue(".p7m"))
    End Sub

    Private Function ClassesValue(subKey As String) As Object
        ' Reads the default (unnamed) value of a key under the current user's Classes.
        Using key = Registry.CurrentUser.OpenSubKey("Software\Classes\" & subKey)
            Return key.GetValue(String.Empty)
        End Using
    End Function

End Class
