''' <summary>An HRESULT as COM methods return it.</summary>
Public Enum ComResult As Integer
    S_OK = 0
    S_FALSE = 1
End Enum

Friend Class NativeMethods
    ''' <summary>Runs a command line such as "C:\player.exe" "song.mp3": the program, then its arguments.</summary>
    Public Shared Sub RunCommand(commandLine As String)
        Dim match = Text.RegularExpressions.Regex.Match(commandLine.Trim(), "^(""(?<file>[^""]+)""|(?<file>\S+))\s*(?<args>.*)$")
        Process.Start(New ProcessStartInfo(match.Groups("file").Value, match.Groups("args").Value) With {.UseShellExecute = False})
    End Sub
End Class
