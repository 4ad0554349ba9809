#!/bin/sh
# STAND-IN for the Windows desktop programs that Garbefen starts: Windows Explorer (explorer.exe),
# Internet Explorer (iexplore.exe) and Windows Media Player (wmplayer.exe). It shows nothing: it appends
# one line "<name> <args>" to $GARBEFEN_DESKTOP_LOG (default: desktop.log beside this script) and exits 0.
# The wrappers explorer.exe, iexplore.exe and wmplayer.exe beside it call it with their own name first.
here=$(cd "$(dirname "$0")" && pwd)
name=${1:-desktop-standin}
[ $# -gt 0 ] && shift
printf '%s %s\n' "$name" "$*" >> "${GARBEFEN_DESKTOP_LOG:-$here/desktop.log}"
exit 0
