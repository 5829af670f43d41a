Imports System.IO

''' <summary>
''' Provides functions for creating, safely deleting, and managing temporary files and directories.
''' </summary>
Public Module TempUtils

    ''' <summary>
    ''' The full path to the temporary directory used for saving embedded images (e.g., in Fxmlviewer).
    ''' A subdirectory named "fxmlviewer_images" in the OS temp folder.
    ''' </summary>
    Public ReadOnly Property TempImagesDir() As String
        Get
            ' The path is recomputed on every read. Before Strings.Init it resolves to a folder
            ' literally named "TempImagesDirName" in the temp folder.
            Return IO.Path.Combine(IO.Path.GetTempPath(), Strings.GetString("TempImagesDirName"))
        End Get
    End Property

    ''' <summary>
    ''' The full path to the temporary directory used specifically for receiving file extractions from drag/drop to external programs.
    ''' A subdirectory named "fxmlviewer_drops" in the OS temp folder.
    ''' </summary>
    Public ReadOnly Property DragTempDir() As String
        Get
            ' Same dependency on Strings.Init as TempImagesDir.
            Return IO.Path.Combine(IO.Path.GetTempPath(), Strings.GetString("DragTempDirName"))
        End Get
    End Property

    ''' <summary>
    ''' Cleans up the temporary directories used on application startup.
    ''' This deletes the files in the drop directory and in the images directory (avoiding conflicts if the app crashed).
    ''' </summary>
    Public Sub CleanupTempOnStartup()
        ' SafeDeleteDirectory catches its own errors, so a failure on the drop folder does not
        ' stop the images folder from being cleared.
        Try
            ' Delete entire drop directory (we completely drop old states from the previous run)
            SafeDeleteDirectory(DragTempDir)

            ' Clear images directory
            SafeDeleteDirectory(TempImagesDir)
        Catch ex As Exception
            LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "CleanupTempOnStartup") & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Safely deletes a file from the filesystem without throwing exceptions if it fails.
    ''' </summary>
    ''' <param name="filePath">The full path to the file to delete.</param>
    Public Sub SafeDeleteFile(ByVal filePath As String)
        Try
            ' A missing file is skipped, so deleting twice is harmless.
            If File.Exists(filePath) Then
                File.Delete(filePath)
            End If
        Catch ex As Exception
            ' A locked or protected file is logged and left in place, and the caller carries on.
            LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "SafeDeleteFile") & filePath & " - " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Safely deletes the files in a directory, then the directory itself if no files remain. Doesn't throw exceptions.
    ''' </summary>
    ''' <param name="dirPath">The full path to the directory to delete.</param>
    Public Sub SafeDeleteDirectory(ByVal dirPath As String)
        Try
            If Directory.Exists(dirPath) Then

                ' Delete the files in the folder
                Dim files() As String = Directory.GetFiles(dirPath)

                ' Only top-level files are removed. Subdirectories are not touched.
                For i As Integer = 0 To files.Length - 1

                    SafeDeleteFile(files(i))
                Next

                ' Only remove the directory if we successfully cleared it
                If Directory.GetFiles(dirPath).Length = 0 Then
                    Directory.Delete(dirPath)
                End If
            End If
        Catch ex As Exception
            LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "SafeDeleteDirectory") & dirPath & " - " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Creates a temporary file with the given name in the <see cref="DragTempDir"/> 
    ''' based on the provided byte array content.
    ''' Util for creating drag target files.
    ''' </summary>
    ''' <param name="name">The expected target filename.</param>
    ''' <param name="bytes">The binary data to write.</param>
    ''' <returns>The path to the created temp file, or Nothing if creation failed.</returns>
    Public Function CreateTempFileForBytes(ByVal name As String, ByVal bytes() As Byte) As String
        Try
            ' The folder is created when first needed because startup cleanup may have removed it.
            If Not Directory.Exists(DragTempDir) Then
                Directory.CreateDirectory(DragTempDir)
            End If

            Dim pathToSave As String = Path.Combine(DragTempDir, name)

            ' The suffix is built from the original name each time. If "a.pdf" exists, the next
            ' tries are "a(1).pdf", then "a(2).pdf".
            Dim idx As Integer = 1
            While File.Exists(pathToSave)
                pathToSave = Path.Combine(DragTempDir, Path.GetFileNameWithoutExtension(name) & "(" & idx.ToString() & ")" & Path.GetExtension(name))
                idx += 1
            End While

            File.WriteAllBytes(pathToSave, bytes)
            Return pathToSave
        Catch ex As Exception
            LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "CreateTempFileForBytes") & name & " - " & ex.ToString())
            ' Returns Nothing on any failure, so callers must check the result before using it as
            ' a path.
            Return Nothing
        End Try
    End Function

End Module
