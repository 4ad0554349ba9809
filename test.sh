#!/usr/bin/env bash
# Installs what a clean Debian machine lacks, builds the program and its stand-ins, starts the
# local web replacement (stubs/WebStub) and runs the tests through it.
set -euo pipefail
cd "$(dirname "$0")"
export DEBIAN_FRONTEND=noninteractive
if ! command -v mono >/dev/null || ! command -v xvfb-run >/dev/null || ! command -v ffmpeg >/dev/null; then
  apt-get update -q && apt-get install -y -q mono-complete xvfb xauth ffmpeg
fi
dotnet build -c Release stubs/WebStub/WebStub.vbproj -v q -nologo
dotnet build tests/GarbefenTests -v q -nologo
eval "$(stubs/Desktop/register.sh)"
export DOTNET_CLI_HOME="$HOME" NUGET_PACKAGES="${NUGET_PACKAGES:-$HOME/.nuget/packages}"
export HOME="$(mktemp -d)" MONO_IOMAP=all GARBEFEN_STUB_LOG="$(mktemp -d)" GARBEFEN_DESKTOP_LOG="$(mktemp -d)/desktop.log"
mono stubs/WebStub/bin/Release/net48/WebStub.exe 18080 --latest-version 99.0.0.0 > "$GARBEFEN_STUB_LOG/server.out" 2>&1 &
STUB=$!
# On exit, end the stub and what this run started that is still running (the program's proxies),
# known by this run's own GARBEFEN_STUB_LOG in their environment.
trap 'kill $STUB $(grep -lzx "GARBEFEN_STUB_LOG=$GARBEFEN_STUB_LOG" /proc/[0-9]*/environ 2>/dev/null | cut -d/ -f3) 2>/dev/null || true' EXIT
export http_proxy=http://127.0.0.1:18080 no_proxy=127.0.0.1,localhost
xvfb-run -a dotnet test tests/GarbefenTests --no-build -nologo
