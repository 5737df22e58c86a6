#!/bin/sh
# The install as a user runs it, for the tests: setup/install.sh into the folder $1, the setup's
# custom action (which makes forms) on a display of its own, then the setup's install date set
# back $2 days. The date is set here, not by the test: Mono writes a registry key that a process
# changed back whole, later, over what the install wrote meanwhile.
set -e
repo=$(cd "$(dirname "$0")/../.." && pwd)
rm -rf /usr/share/YawnBuster
# One test install stands at a time, as they share the all-users folder: the one before goes.
last=/tmp/YawnBuster.tests.install
[ ! -f $last ] || rm -rf "$(cat $last)"
echo "$1" > $last
xvfb-run -a "$repo/setup/install.sh" "$1"
csharp -e 'Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Northwind Software\YawnBuster").SetValue("ActivityBuilderKey", System.DateTime.Today.AddDays(-'"$2"').ToString("MM-dd-yyyy"));'
