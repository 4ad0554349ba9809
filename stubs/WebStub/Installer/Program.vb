' Stand-in for the Garbefen update installer served by the WebStub test server; not the real installer.
' It installs nothing. It appends "installer ran with: <args>" to installer.log in the stub's log
' folder and exits: directly when GARBEFEN_STUB_LOG names that folder, otherwise by telling the
' WebStub service (event=InstallerRan, through the http_proxy the program was started with), which
' writes the same line into its own log folder; failing both, beside this exe.
' "GarbefenSetup.exe /readme" prints the embedded texts (README.txt, the server's NOTES.md, this source).
Imports System.IO
Imports System.Net

Module Installer
    Function Main(args As String()) As Integer
        If args.Length = 1 AndAlso args(0).ToLowerInvariant() = "/readme" Then
            For Each name In {"README.txt", "WebStub-NOTES.md", "Program.vb"}
                Using s = GetType(Installer).Assembly.GetManifestResourceStream(name), rd As New StreamReader(s)
                    Console.WriteLine(If(name = "README.txt", "", vbLf & "==== " & name & " ====" & vbLf) & rd.ReadToEnd())
                End Using
            Next
            Return 0
        End If
        Dim joined = String.Join(" ", args.Select(Function(a) If(a.Contains(" "), """" & a & """", a)))
        Dim line = Date.Now.ToString("yyyy-MM-dd HH:mm:ss.fff") & " installer ran with: " & joined
        Console.WriteLine(line)
        Dim dir = Environment.GetEnvironmentVariable("GARBEFEN_STUB_LOG")
        If String.IsNullOrEmpty(dir) AndAlso Not String.IsNullOrEmpty(Environment.GetEnvironmentVariable("http_proxy")) Then
            Try
                Using wc As New WebClient()
                    wc.UploadValues("http://dranotia.example/services/garbefen.php?event=InstallerRan", New Specialized.NameValueCollection From {{"Args", joined}})
                End Using
                Return 0
            Catch ex As WebException
                Console.WriteLine("could not reach the WebStub service: " & ex.Message)
            End Try
        End If
        If String.IsNullOrEmpty(dir) Then dir = AppDomain.CurrentDomain.BaseDirectory
        Directory.CreateDirectory(dir)
        File.AppendAllText(Path.Combine(dir, "installer.log"), line & vbLf)
        Return 0
    End Function
End Module
