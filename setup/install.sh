#!/bin/sh
# Installs YawnBuster into a folder as its setup does: lays the install image (this folder and
# the built programs) into the folder, then runs the setup custom action through InstallUtil.
# Usage (after `dotnet build GardaTia.slnx`, as root): setup/install.sh <install folder>
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
dir=$(mkdir -p "$1" && cd "$1" && pwd)
cp -r "$repo/010_PackRegistryManager/src/bin/Debug/." "$repo/001_AddinSetupCustomAction/src/bin/Debug/." "$dir"
cd "$repo/setup"
cp -r temp PackInstaller.config test.swf prm 'c:\IPAddress.txt' "$dir"
cp "$repo/stubs/di_Blowfish/bin/libdi_Blowfish.so" "$dir/temp/di_Blowfish.dll"
cp "$repo/stubs/RegSvr32/RegSvr32.exe" "$repo/stubs/CACLS/CACLS" "$dir"
mkdir -p "$dir/YawnBuster/Activities"
cp -r "YawnBuster Essentials" "$dir/YawnBuster/Activities"
cd "$dir"
PATH="$dir:$PATH" MONO_IOMAP=all mono "$repo/stubs/InstallUtil/bin/Debug/InstallUtil.exe" "/target=$dir/" AddinSetupCustomAction.dll
