#!/usr/bin/env bash
# Builds TiltView and starts it. Its data folder (CommonApplicationData/IXRARIX/TiltView, under
# Mono /usr/share/IXRARIX/TiltView) is made as an installation makes it.
set -e
cd "$(dirname "$0")"
dotnet build src/TiltView.vbproj -nologo -v q >/dev/null
data=/usr/share/IXRARIX/TiltView
mkdir -p "$data"
cd src/bin/Debug/net48
MONO_IOMAP=all mono TiltView.exe
