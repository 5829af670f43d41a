''' <summary>
''' Checks the log module against its one shared file under the roaming application data folder, so
''' each test reads back the last lines written there.
''' </summary>
Public Class LogUtilsTests

    <Fact>
    Public Sub Initialize_WritesTheStartupLineToTheAppDataLog()
        InitEnglish()
        LogUtils.Initialize()

        Dim expected = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "fxmlviewer", "fxmlviewer.log")
        Assert.Equal(expected, LogUtils.LogFilePath)
        ' Initialize runs after InitEnglish, so its startup line carries the English text.
        Assert.EndsWith(" Application startup", File.ReadAllLines(expected).Last())
    End Sub

    <Fact>
    Public Sub Log_AppendsATimestampedLine()
        LogUtils.Log("log test line")

        ' Each line is a second-precision timestamp, a space, then the message as given.
        Assert.Matches("^\d{4}-\d\d-\d\dT\d\d:\d\d:\d\d log test line$", File.ReadAllLines(LogUtils.LogFilePath).Last())
    End Sub

    <Fact>
    Public Sub Log_CutsALogOver64KiBBackToTheWholeLinesOfItsTail()
        Directory.CreateDirectory(Path.GetDirectoryName(LogUtils.LogFilePath))
        ' Each seeded line is 100 characters, so 1000 of them far exceed 65536 and the next Log
        ' call must cut the file.
        File.WriteAllLines(LogUtils.LogFilePath, Enumerable.Range(0, 1000).Select(Function(i) i.ToString("D5") & New String("x"c, 95)))

        LogUtils.Log("after trim")

        Dim text = File.ReadAllText(LogUtils.LogFilePath)
        ' The cut keeps at most 65536 characters and drops no more than about one seeded line
        ' below that.
        Assert.InRange(text.Length, 65536 - 101, 65536)
        ' The first remaining line must be a whole seeded line, not the cut-off end of one.
        Assert.Matches("^\d{5}x{95}$", text.Substring(0, text.IndexOf(Environment.NewLine)))
        Assert.EndsWith(" after trim" & Environment.NewLine, text)
    End Sub

End Class
