Imports System.IO
Imports System.Text

''' <summary>
''' Module-wide state: every write goes through the single logFile path, and the file is cut back to
''' about MaxLogBytes after each append.
''' </summary>
Public Module LogUtils

    ''' <summary>
    ''' Until Initialize runs, this returns the hardcoded default path below. After a successful
    ''' Initialize it returns the resource-based path.
    ''' </summary>
    ReadOnly Property LogFilePath As String
        Get
            Return logFile
        End Get
    End Property

    ''' <summary>
    ''' TrimLog compares the file length against this value but slices the text by characters.
    ''' </summary>
    Private Const MaxLogBytes As Integer = 65536 ' 64kb

    '%AppData%\fxmlviewer\fxmlviewer.log
    Private logFile As String =
        Path.Combine(
        Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
        "fxmlviewer",
        "fxmlviewer.log")

    ''' <summary>
    ''' Call this before Log, so that entries land in the resource-based location rather than the
    ''' default one.
    ''' </summary>
    Public Sub Initialize()
        Try
            ' Try to load folder/file name from resources
            Try
                ' If either resource lookup throws, logFile keeps its initial value. The failure
                ' goes to the temp folder, because the real log location is not settled yet.
                Dim folderName As String = Strings.GetString("AppDataFolderName")
                Dim logFileName As String = Strings.GetString("LogFileName")
                logFile = Path.Combine(
                    Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData),
                    folderName,
                    logFileName)
            Catch ex As Exception
                ' swallow — keep the hardcoded fallback above
                Try
                    File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer.log"), DateTime.Now.ToString("s") & " LogUtils.Initialize fallback: " & ex.ToString() & Environment.NewLine)
                Catch
                End Try
            End Try

            ' Ensure the directory exists before writing/trimming
            Dim dir = Path.GetDirectoryName(logFile)
            If Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If

            File.AppendAllText(logFile, DateTime.Now.ToString("s") & " " & Strings.GetString("LogStartup") & Environment.NewLine)
            TrimLog()
        Catch ex As Exception
            ' Best-effort logging during initialization: try to write a fallback entry
            Try
                ' This fallback calls Strings.GetString, which can throw too. That is why a
                ' second, resource-free fallback follows.
                File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer.log"), DateTime.Now.ToString("s") & " " & String.Format(Strings.GetString("LogErrInContext"), "Initialize") & ex.ToString() & Environment.NewLine)
            Catch ignore As Exception
                ' silently ignore - logging should not crash the app
                Try
                    ' Lower-level fallback: try to capture both exceptions into a dedicated fallback file
                    File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer_fallback.log"), DateTime.Now.ToString("s") & " Initialize fallback: original=" & ex.ToString() & "; fallback=" & ignore.ToString() & Environment.NewLine)
                Catch
                End Try
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Log never throws. A failure here is written to the temp folder instead. That copy is never
    ''' trimmed.
    ''' </summary>
    Public Sub Log(ByVal msg As String)
        Try
            ' Ensure the directory exists before writing/trimming
            Dim dir = Path.GetDirectoryName(logFile)
            If Not Directory.Exists(dir) Then
                Directory.CreateDirectory(dir)
            End If

            File.AppendAllText(logFile, DateTime.Now.ToString("s") & " " & msg & Environment.NewLine)
            ' Trimming after every append keeps the file bounded without needing a separate
            ' cleanup pass.
            TrimLog()
        Catch ex As Exception
            ' Best-effort logging for Log failure — only use File.AppendAllText on fallback
            Try
                File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer.log"), DateTime.Now.ToString("s") & " " & msg & " " & String.Format(Strings.GetString("LogErrInContext"), "Log") & ex.ToString() & Environment.NewLine)
            Catch ignore As Exception
                ' silently ignore - logging should not crash the app
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Not called from its own catch: the catch writes directly to the file, because Log would call
    ''' TrimLog again.
    ''' </summary>
    Private Sub TrimLog()
        Try
            If Not File.Exists(logFile) Then Return

            Dim fi As New FileInfo(logFile)
            If fi.Length <= MaxLogBytes Then Return

            ' Keep only the tail (last MaxLogBytes) and align to the next complete line.
            Dim allText As String = File.ReadAllText(logFile)
            ' Example: for 70,000 characters, start is 70,000 - 65,536 = 4,464.
            Dim start As Integer = Math.Max(0, allText.Length - MaxLogBytes)
            Dim tail As String = allText.Substring(start)

            ' Align to the next newline to avoid cutting a line in half
            Dim newlineIdx As Integer = tail.IndexOf(Environment.NewLine)
            ' With no newline in the tail, the tail is kept as is and may start mid-line.
            If newlineIdx >= 0 Then
                tail = tail.Substring(newlineIdx + Environment.NewLine.Length)
            End If

            File.WriteAllText(logFile, tail)
        Catch ex As Exception
            ' Avoid recursive TrimLog calls. Use File.AppendAllText in fallback and rely silently.
            Try
                File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer.log"), DateTime.Now.ToString("s") & " " & String.Format(Strings.GetString("LogErrInContext"), "TrimLog") & ex.ToString() & Environment.NewLine)
            Catch ignore As Exception
                Try
                    File.AppendAllText(Path.Combine(Path.GetTempPath(), "fxmlviewer_fallback.log"), DateTime.Now.ToString("s") & " TrimLog fallback error: " & ignore.ToString() & Environment.NewLine)
                Catch
                End Try
            End Try
        End Try
    End Sub

End Module
