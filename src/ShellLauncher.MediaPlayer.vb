Partial Public Class ShellLauncher
    ''' <summary>
    ''' Opens the address in Windows Media Player, found under its App Paths key. A leftover Windows
    ''' Media Player dialog is closed first.
    ''' </summary>
    Private Shared Sub OpenFileWithWMP(ByVal url As String)
        CloseAutoCloseWMP()
        ' The address is quoted so that spaces keep it one argument.
        Process.Start(CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\wmplayer.exe", String.Empty, "C:\Program Files\Windows Media Player\wmplayer.exe")), """" & url & """")
    End Sub
End Class
