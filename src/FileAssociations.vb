' Writes per-user registry entries under HKCU Software\Classes so .p7m files open with the running
' executable and show its first icon. EnsureFileAssociations takes the assembly location,
' initialises Strings for the friendly name and passes both to RegisterExt. RegisterExt writes the
' extension, ProgId, open command and DefaultIcon keys in that order. Each value is written only
' when it differs from the stored one, so repeated calls leave the registry unchanged. Any failure
' is logged and reported as False rather than thrown.
Imports System.Reflection
Imports Microsoft.Win32

Friend Module FileAssociations

    ' Registers file type associations (.p7m) under HKCU so the current user gets
    ' the right executable shown in Explorer as "this app" (e.g. unp7m.exe).
    Public Function EnsureFileAssociations() As Boolean
        Try
            Dim exePath As String = Assembly.GetExecutingAssembly().Location
            ' An empty location leaves nothing to put in the open command, so registration is
            ' skipped.
            If String.IsNullOrEmpty(exePath) Then Return False

            ' initialize Strings
            Try
                ' A failure here is only logged, so the friendly-name lookup below still runs.
                Strings.Init()
            Catch ex As Exception
                LogUtils.Log(String.Format(Strings.GetString("LogErrInContext"), "EnsureFileAssociations") & ex.ToString())
            End Try

            ' resources
            Dim p7mFriendly = Strings.GetString("AssocP7m")

            ' Register .p7m => progId unp7m.P7Mfile
            Return RegisterExt(".p7m", "unp7m.P7Mfile", p7mFriendly, exePath)
        Catch ex As Exception
            LogUtils.Log(Strings.GetString("LogErrFileAssoc") & ex.ToString())
            Return False
        End Try
    End Function

    Private Function RegisterExt(ext As String, progId As String, friendlyName As String, exePath As String) As Boolean
        Try
            ' Register extension default value to progId
            Using extKey = Registry.CurrentUser.CreateSubKey("Software\Classes\" & ext)
                If extKey Is Nothing Then Return False
                If Not (Convert.ToString(extKey.GetValue(String.Empty)) = progId) Then
                    extKey.SetValue(String.Empty, progId, RegistryValueKind.String)
                End If
            End Using

            ' Register ProgId default value to friendly name
            Using progKey = Registry.CurrentUser.CreateSubKey("Software\Classes\" & progId)
                If progKey Is Nothing Then Return False
                If Not (Convert.ToString(progKey.GetValue(String.Empty)) = friendlyName) Then
                    progKey.SetValue(String.Empty, friendlyName, RegistryValueKind.String)
                End If
            End Using

            ' shell\open\command -> "path\to\exe" "%1"
            Using cmdKey = Registry.CurrentUser.CreateSubKey("Software\Classes\" & progId & "\shell\open\command")
                If cmdKey Is Nothing Then Return False
                Dim cmdVal As String = """" & exePath & """ ""%1"""
                If Not (Convert.ToString(cmdKey.GetValue(String.Empty)) = cmdVal) Then
                    cmdKey.SetValue(String.Empty, cmdVal, RegistryValueKind.String)
                End If
            End Using

            ' DefaultIcon -> exe,0
            Using iconKey = Registry.CurrentUser.CreateSubKey("Software\Classes\" & progId & "\DefaultIcon")
                If iconKey Is Nothing Then Return False
                ' The suffix ,0 selects the first icon resource in the executable.
                Dim iconVal As String = exePath & ",0"
                If Not (Convert.ToString(iconKey.GetValue(String.Empty)) = iconVal) Then
                    iconKey.SetValue(String.Empty, iconVal, RegistryValueKind.String)
                End If
            End Using

            Return True
        Catch ex As Exception
            LogUtils.Log(Strings.GetString("LogErrFileAssoc") & ex.ToString())
            Return False
        End Try
    End Function

End Module
