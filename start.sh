#!/usr/bin/env bash
# Builds TiltView and the bus stand-in, makes the program's data folder as an installation makes
# it (CommonApplicationData/IXRARIX/TiltView, under Mono /usr/share/IXRARIX/TiltView) with a
# TiltView.ini that points at the stand-in, starts the stand-in with the data file given (default
# stubs/sensors.txt) and then the program.
set -e
cd "$(dirname "$0")"
data_file=$(realpath "${1:-stubs/sensors.txt}")
dotnet build src/TiltView.vbproj -nologo -v q >/dev/null
dotnet build stubs/BusSim/BusSim.vbproj -nologo -v q >/dev/null
data=/usr/share/IXRARIX/TiltView
mkdir -p "$data"
[ -f "$data/TiltView.ini" ] || cp stubs/TiltView.ini "$data/TiltView.ini"
mono stubs/BusSim/bin/Debug/net48/BusSim.exe "$data_file" &
sim=$!
trap 'kill $sim 2>/dev/null' EXIT
cp stubs/BusSim/bin/Debug/net48/BusSim.exe src/bin/Debug/net48/
cd src/bin/Debug/net48
MONO_IOMAP=all mono TiltView.exe
