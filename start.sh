#!/usr/bin/env bash
# Starts Garbefen under Xvfb with the local web replacement of stubs/ playing every site.
# Arguments go to Garbefen.exe (e.g. /AutomaticMode, /Proxy). Build first with test.sh or
# `dotnet build src` and `dotnet build -c Release stubs/WebStub/WebStub.vbproj`.
set -euo pipefail
cd "$(dirname "$0")"
eval "$(stubs/Desktop/register.sh)"
export MONO_IOMAP=all
mono stubs/WebStub/bin/Release/net48/WebStub.exe 18080 ${LATEST_VERSION:+--latest-version $LATEST_VERSION} &
trap 'kill $! 2>/dev/null' EXIT
export http_proxy=http://127.0.0.1:18080 no_proxy=127.0.0.1,localhost
cd src/bin/Debug/net48
xvfb-run -a -s "-screen 0 1280x1024x24" mono Garbefen.exe "$@"
