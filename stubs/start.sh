#!/bin/sh
# Starts the program with stand-ins: lays out a stand-in studio install of version $1 (4, 5 or 6)
# in a new temporary folder, puts the stand-in firmware images in firmware/ beside the program,
# links them as frmMain opens them (link-firmware.sh), and starts it.
set -e
cd "$(dirname "$0")/.."
dotnet build -v q -nologo stubs/StandInStudio
dotnet build -v q -nologo src
studio=$(mktemp -d)
# Mono keeps the LocalMachine hive (version 4's AVRToolsPath) in the stand-in folder, not /etc.
export MONO_IOMAP=all MONO_REGISTRY_PATH="$studio/registry"
echo "stand-in install: $(mono stubs/StandInStudio/bin/Debug/net48/StandInStudio.exe "$1" "$studio")"
cp stubs/firmware/* src/bin/Debug/net48/firmware/
stubs/link-firmware.sh src/bin/Debug/net48
cd src/bin/Debug/net48
exec mono mkIIupgrader.exe
