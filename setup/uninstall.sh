#!/bin/sh
# Uninstalls YawnBuster from its install folder as its setup does: runs the setup custom action's
# uninstall through InstallUtil, then removes the folder. Usage (as root): setup/uninstall.sh <install folder>
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
dir=$(cd "$1" && pwd)
cd "$dir"
# As in install.sh: Mono fails on a listed process that has ended since the list was taken, and the
# custom action's uninstall stops with that error. The setup runs it again then.
for try in 1 2 3; do
  status=0
  out=$(PATH="$dir:$PATH" MONO_IOMAP=all mono "$repo/stubs/InstallUtil/bin/Debug/InstallUtil.exe" /u AddinSetupCustomAction.dll 2>&1) || status=$?
  printf '%s\n' "$out"
  [ $status -ne 0 ] && printf '%s' "$out" | grep -q "has exited" || break
done
[ $status -eq 0 ]
csharp -e 'Microsoft.Win32.Registry.LocalMachine.DeleteSubKeyTree(@"Software\Microsoft\Office\PowerPoint\Addins\GardaTia.Connect", false);'
cd /
rm -rf "$dir"
