#!/bin/sh
# The install as a user runs it, for the tests: setup/install.sh into the folder $1, on the tests'
# display, then the setup's install date set back $2 days. The date is set here, not by the test:
# Mono writes a registry key that a process changed back whole, later, over what the install wrote
# meanwhile.
# With no folder it installs nothing: the test projects end so, leaving no install behind.
set -e
# What it prints goes to one stream, which the test shows when the install fails.
exec 2>&1
repo=$(cd "$(dirname "$0")/../.." && pwd)
# One test install stands at a time, as they share the all-users folder: the one before is
# uninstalled by prm, which takes away what it laid outside the folder, and removed.
last=/tmp/YawnBuster.tests.install
if [ -f $last ]; then
  (cd "$(cat $last)" && MONO_IOMAP=all mono prm.exe u "YawnBuster Essentials" >/dev/null 2>&1) || true
  rm -rf "$(cat $last)" $last
fi
rm -rf /usr/share/YawnBuster
if [ $# -eq 0 ]; then
  # The registry keys and values that the installs and the tests wrote.
  csharp -e 'var m = Microsoft.Win32.Registry.LocalMachine; foreach (string k in new[] { @"SOFTWARE\Northwind Software", @"Software\Microsoft\Office\PowerPoint\Addins\GardaTia.Connect", @"SOFTWARE\Microsoft\office\12.0" }) m.DeleteSubKeyTree(k, false); m.OpenSubKey("SOFTWARE", true).DeleteValue("InstallKey", false);'
  # A key a process, as in setup/install.sh.
  csharp -e 'Microsoft.Win32.Registry.LocalMachine.OpenSubKey(@"SOFTWARE\Microsoft\Windows NT\CurrentVersion", true)?.DeleteValue("ProductId", false);'
  exit 0
fi
echo "$1" > $last
"$repo/setup/install.sh" "$1"
csharp -e 'Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Northwind Software\YawnBuster").SetValue("ActivityBuilderKey", System.DateTime.Today.AddDays(-'"$2"').ToString("MM-dd-yyyy"));'
