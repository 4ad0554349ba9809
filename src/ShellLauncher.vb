' Opens links, folders and media through the Windows shell, and falls back to a named program or
' explorer.exe when a plain shell launch throws. Media playback first looks up the user's .mp3
' handler in the registry through GetMp3HandlerCommand. GetCompatibleMp3Command then filters that
' handler. The chosen command has the URL substituted for %1. If any step yields nothing, or
' running the command fails, it falls back to OpenFileWithWMP. The Shell32 declarations support
' showing a file selected in its Explorer folder.
Partial Public Class ShellLauncher

    Private Declare Auto Function FindWindow Lib "user32.dll" (ByVal className As String, ByVal windowName As String) As IntPtr
    Private Declare Auto Function SendMessage Lib "user32.dll" (ByVal hWnd As IntPtr, ByVal msg As UInteger, ByVal wParam As IntPtr, ByVal lParam As IntPtr) As IntPtr
    Private Declare Unicode Function SHILCreateFromPath Lib "Shell32" (ByVal path As String, ByRef pidl As IntPtr, ByRef attributes As Integer) As Integer
    Private Declare Sub ILFree Lib "Shell32" (ByVal pidl As IntPtr)
    Private Declare Function SHOpenFolderAndSelectItems Lib "Shell32" (ByVal folderPidl As IntPtr, ByVal itemCount As UInteger, ByVal itemPidls As IntPtr, ByVal flags As Integer) As IntPtr


    Shared Sub OpenInBrowser(ByVal link As String)
        Try
            Process.Start(link)
        Catch ex As Exception
            ' Starts the program registered under Internet Explorer's App Paths key with the link
            ' as its argument, with the fixed path passed as the lookup's default.
            Process.Start(CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\IEXPLORE.EXE", String.Empty, "C:\Program Files\Internet Explorer\IEXPLORE.EXE")), link)
        End Try
    End Sub

    Shared Sub StartProcess(ByVal link As String)
        Try
            Process.Start(link)
        Catch ex As Exception
            ' The link is wrapped in quotes so that explorer.exe receives a path with spaces as
            ' one argument.
            Process.Start("explorer.exe", """" & link & """")
        End Try
    End Sub


    Shared Sub OpenDirect(ByVal link As String)
        ' Has no fallback, so any failure from Process.Start reaches the caller.
        Process.Start(link)
    End Sub

    Shared Sub OpenWithMediaPlayer(ByVal file As String)
        Try
            Process.Start(file)
        Catch ex As Exception
            Process.Start(CStr(Microsoft.Win32.Registry.GetValue("HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\wmplayer.exe", String.Empty, "C:\Program Files\Windows Media Player\wmplayer.exe")), """" & file & """")
        End Try
    End Sub

    Shared Sub OpenWithPreferredPlayer(ByVal url As String)
        ' When the setting is on, the handler lookup is skipped and Windows Media Player is used.
        ' Otherwise player is Nothing only when no compatible handler was found.
        Dim player = If(Bootstrap.Settings.AlwaysUseWindowsMediaPlayer, Nothing, GetCompatibleMp3Command())
        If player Is Nothing Then
            OpenFileWithWMP(url)
        Else
            ' The link goes in as one quoted argument; its own quotes are percent-encoded, so it
            ' cannot end that argument and add others.
            Dim command = player.Replace("""%1""", "%1").Replace("%1", """" & url.Replace("""", "%22") & """")
            ' With a handler of "C:\p.exe" "%1" and a url of a"b, the command becomes "C:\p.exe"
            ' "a%22b". The quotes around %1 are stripped first so that they are not doubled.
            Try
                NativeMethods.RunCommand(command)
            Catch ex As Exception
                OpenFileWithWMP(url)
            End Try
        End If
    End Sub

    Private Shared Sub CloseAutoCloseWMP()
        Try
            ' #32770 is the standard dialog window class, so this matches only a dialog titled
            ' Windows Media Player. &H10 (WM_CLOSE) asks that dialog to close.
            Dim window = FindWindow("#32770", "Windows Media Player")
            If window = IntPtr.Zero Then Exit Sub
            SendMessage(window, &H10, IntPtr.Zero, IntPtr.Zero)
        Catch ex As Exception
        End Try
    End Sub


    ''' <summary>
    ''' Rejects handlers whose command text mentions zune, itunes or ehshell by returning Nothing,
    ''' which sends the caller to its Windows Media Player path.
    ''' </summary>
    Shared Function GetCompatibleMp3Command() As String
        Dim command = GetMp3HandlerCommand()
        If String.IsNullOrEmpty(command) Then Return Nothing
        Dim lowerCommand = command.ToLower()
        If lowerCommand.Contains("zune") Then Return Nothing
        If lowerCommand.Contains("itunes") Then Return Nothing
        If lowerCommand.Contains("ehshell") Then Return Nothing
        Return command
    End Function

    Shared Function GetMp3HandlerCommand() As String
        Try
            Dim type = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\.mp3", String.Empty, Nothing))

            'http://social.technet.microsoft.com/Forums/nl/mdopsteamtbls/thread/e9b72b40-a691-4dd7-8cf3-4e75bf672170
            Dim userChoice = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\.mp3\UserChoice", "Progid", Nothing))
            ' The per-user UserChoice ProgID overrides the machine-wide default type for .mp3.
            If Not String.IsNullOrEmpty(userChoice) Then type = userChoice

            If String.IsNullOrEmpty(type) Then Return Nothing
            Dim verb = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\" & type & "\Shell", String.Empty, Nothing))
            ' The Shell key's default value names the default verb. When it is empty, "open" is
            ' assumed.
            If String.IsNullOrEmpty(verb) Then verb = "open"

            Dim command = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\" & type & "\Shell\" & verb & "\Command", String.Empty, Nothing))
            ' When the chosen verb has no command, the play verb is tried next.
            If String.IsNullOrEmpty(command) Then command = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\" & type & "\Shell\play\Command", String.Empty, Nothing))
            If String.IsNullOrEmpty(command) Then Return Nothing


            ' %L is turned into %1 so that one placeholder check here and one Replace in
            ' OpenWithPreferredPlayer cover both forms.
            command = command.Replace("%L", "%1")
            If command.Contains("%1") = False Then Return Nothing

            ' Windows Media Player handlers are rejected so that callers use their own WMP path
            ' instead.
            If command.ToLower.Contains("wmplayer") Then Return Nothing

            Return command
        Catch ex As System.Security.SecurityException
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' extension must include its leading dot (for example ".mp3"), because it is appended directly
    ''' to the key path. The DefaultIcon string is returned unparsed.
    ''' </summary>
    Public Shared Function GetFileTypeIcon(ByVal extension As String) As String
        Dim type = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\" & extension, String.Empty, Nothing))
        Dim userChoice = CStr(Microsoft.Win32.Registry.GetValue("HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\FileExts\" & extension & "\UserChoice", "Progid", Nothing))
        If Not String.IsNullOrEmpty(userChoice) Then type = userChoice
        If String.IsNullOrEmpty(type) Then Return Nothing
        Return CStr(Microsoft.Win32.Registry.GetValue("HKEY_CLASSES_ROOT\" & type & "\DefaultIcon", String.Empty, Nothing))
    End Function

    Shared Sub SelectFileInExplorer(ByVal file As String)
        Try
            Dim pidl As IntPtr
            Dim sfgao As Integer
            SHILCreateFromPath(file, pidl, sfgao)

            ' A zero ID list means the path could not be resolved. Throwing here sends control to
            ' the explorer /select fallback.
            If pidl = 0 Then Throw New Exception
            ' With no child items, passing the file's own ID list opens its parent folder with the
            ' file selected.
            SHOpenFolderAndSelectItems(pidl, 0, IntPtr.Zero, 0)
            ILFree(pidl)
        Catch ex As Exception
            Process.Start("explorer.exe", "/select, """ & file & """")
        End Try
    End Sub

End Class
