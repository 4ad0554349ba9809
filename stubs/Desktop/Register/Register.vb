' Registers the STAND-INS for Internet Explorer and Windows Media Player (../iexplore.exe and
' ../wmplayer.exe, see ../NOTES.md) where ShellLauncher looks them up: the default value of
' HKLM\SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\IEXPLORE.EXE and ...\App Paths\wmplayer.exe.
' Run with Mono, whose registry is a folder of files (HKLM: /etc/mono/registry/LocalMachine on Debian).
' Usage: mono Register.exe [stand-in folder]   (default: the folder holding desktop-standin.sh above
' this program). Reads each value back as ShellLauncher does, then prints on standard output the PATH to
' export so that explorer.exe is found; everything else goes to standard error.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.Win32

Module Register

    Private Const AppPaths As String = "SOFTWARE\Microsoft\Windows\CurrentVersion\App Paths\"

    Function Main(ByVal args As String()) As Integer
        Dim folder As String = If(args.Length > 0, Path.GetFullPath(args(0)), FindStandInFolder())
        If folder Is Nothing OrElse Not File.Exists(Path.Combine(folder, "desktop-standin.sh")) Then
            Console.Error.WriteLine("Register: no desktop-standin.sh in " & If(folder, "(not found)"))
            Return 2
        End If
        ' Key names exactly as ShellLauncher spells them; the files are named in lower case.
        For Each keyName In {"IEXPLORE.EXE", "wmplayer.exe"}
            Dim target = Path.Combine(folder, keyName.ToLowerInvariant())
            Using key = Registry.LocalMachine.CreateSubKey(AppPaths & keyName)
                key.SetValue(String.Empty, target)
            End Using
            Dim readBack = CStr(Registry.GetValue("HKEY_LOCAL_MACHINE\" & AppPaths & keyName, String.Empty, Nothing))
            If readBack <> target Then
                Console.Error.WriteLine("Register: HKLM\" & AppPaths & keyName & " reads back as " & If(readBack, "(nothing)"))
                Return 1
            End If
            Console.Error.WriteLine("HKLM\" & AppPaths & keyName & " = " & readBack)
        Next
        Console.WriteLine("export PATH=""" & folder & ":$PATH""")
        Return 0
    End Function

    ' The first folder above this program that holds desktop-standin.sh.
    Private Function FindStandInFolder() As String
        Dim dir = Path.GetDirectoryName(Reflection.Assembly.GetExecutingAssembly().Location)
        Do While dir IsNot Nothing
            If File.Exists(Path.Combine(dir, "desktop-standin.sh")) Then Return dir
            dir = Path.GetDirectoryName(dir)
        Loop
        Return Nothing
    End Function

End Module
