''' <summary>
''' Exercises the drag and image temp folders, which are shared with the other tests, so each test
''' sets the state it needs first.
''' </summary>
Public Class TempUtilsTests

    <Fact>
    Public Sub CreateTempFileForBytes_NumbersARepeatedName()
        InitEnglish()
        ' Removes earlier drops so the first call gets the bare name.
        If Directory.Exists(TempUtils.DragTempDir) Then Directory.Delete(TempUtils.DragTempDir, True)
        Dim bytes As Byte() = {1, 2, 3}

        Assert.Equal(Path.Combine(TempUtils.DragTempDir, "a.pdf"), TempUtils.CreateTempFileForBytes("a.pdf", bytes))
        ' A taken name gets "(1)", then "(2)", inserted before the extension, and the bytes are
        ' written to the new file.
        Assert.Equal(Path.Combine(TempUtils.DragTempDir, "a(1).pdf"), TempUtils.CreateTempFileForBytes("a.pdf", bytes))
        Assert.Equal(Path.Combine(TempUtils.DragTempDir, "a(2).pdf"), TempUtils.CreateTempFileForBytes("a.pdf", bytes))
        Assert.Equal(bytes, File.ReadAllBytes(Path.Combine(TempUtils.DragTempDir, "a(2).pdf")))
    End Sub

    <Fact>
    Public Sub CleanupTempOnStartup_RemovesBothFoldersWithTheirFiles()
        InitEnglish()
        ' Plants a file in each folder so the cleanup must delete contents as well as folders.
        For Each folder In {TempUtils.DragTempDir, TempUtils.TempImagesDir}
            Directory.CreateDirectory(folder)
            File.WriteAllText(Path.Combine(folder, "left.txt"), "x")
        Next

        TempUtils.CleanupTempOnStartup()

        Assert.False(Directory.Exists(TempUtils.DragTempDir))
        Assert.False(Directory.Exists(TempUtils.TempImagesDir))
    End Sub

    <Fact>
    Public Sub SafeDeleteDirectory_KeepsAFolderWithASubfolderAndLogsTheError()
        InitEnglish()
        ' A unique folder under the system temp path keeps this test apart from the application's
        ' own folders.
        Dim folder = Path.Combine(Path.GetTempPath(), "unp7m_test_" & Guid.NewGuid().ToString("N"))
        ' The subfolder makes the folder's own deletion fail after its files are gone.
        Directory.CreateDirectory(Path.Combine(folder, "sub"))
        File.WriteAllText(Path.Combine(folder, "file.txt"), "x")
        Try
            TempUtils.SafeDeleteDirectory(folder)

            Assert.Empty(Directory.GetFiles(folder))
            Assert.True(Directory.Exists(Path.Combine(folder, "sub")))
            ' The error is logged with the folder path followed by " - " and the message.
            Assert.Contains("Error in SafeDeleteDirectory: " & folder & " - ", File.ReadAllText(LogUtils.LogFilePath))
        Finally
            ' Recursive delete removes what SafeDeleteDirectory left behind.
            Directory.Delete(folder, True)
        End Try
    End Sub

End Class
