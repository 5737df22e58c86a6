#!/bin/sh
# Uninstalls YawnBuster from its install folder as its setup does: runs the setup custom action's
# uninstall through InstallUtil, then removes the folder. Usage (as root): setup/uninstall.sh <install folder>
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
dir=$(cd "$1" && pwd)
cd "$dir"
PATH="$dir:$PATH" MONO_IOMAP=all mono "$repo/stubs/InstallUtil/bin/Debug/InstallUtil.exe" /u AddinSetupCustomAction.dll
csharp -e 'Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"Software\Microsoft\Office\PowerPoint\Addins\GardaTia.Connect", false);'
cd /
rm -rf "$dir"
