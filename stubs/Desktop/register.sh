#!/bin/sh
# Registers the desktop STAND-INS (see NOTES.md) where the program looks for them under Mono:
# builds Register/ with dotnet and runs it with mono, which writes the App Paths keys IEXPLORE.EXE and
# wmplayer.exe (HKLM, Mono's file registry) pointing at iexplore.exe and wmplayer.exe in this folder.
# Standard output is only the PATH line to export (explorer.exe is found through PATH), so:
#   eval "$(stubs/Desktop/register.sh)"
set -e
here=$(cd "$(dirname "$0")" && pwd)
chmod +x "$here/desktop-standin.sh" "$here/explorer.exe" "$here/iexplore.exe" "$here/wmplayer.exe"
dotnet build "$here/Register/Register.vbproj" -c Release -nologo -v q >&2
mono "$here/Register/bin/Release/net48/Register.exe" "$here"
