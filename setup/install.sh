#!/bin/sh
# Installs YawnBuster into a folder as its setup does: lays the install image (this folder and
# the built programs) into the folder, then runs the setup custom action through InstallUtil.
# Usage (after `dotnet build GardaTia.slnx`, as root): setup/install.sh <install folder>
set -e
repo=$(cd "$(dirname "$0")/.." && pwd)
dir=$(mkdir -p "$1" && cd "$1" && pwd)
cp -r "$repo/010_PackRegistryManager/src/bin/Debug/." "$repo/001_AddinSetupCustomAction/src/bin/Debug/." "$dir"
cd "$repo/setup"
cp -r temp PackInstaller.config test.swf prm c: 'c:\IPAddress.txt' "$dir"
cp "$repo/stubs/di_Blowfish/bin/libdi_Blowfish.so" "$dir/temp/di_Blowfish.dll"
cp "$repo/stubs/RegSvr32/RegSvr32.exe" "$repo/stubs/CACLS/CACLS" "$dir"
mkdir -p "$dir/YawnBuster/Activities"
cp -r "YawnBuster Essentials" "$dir/YawnBuster/Activities"
# The core pack's templates are kept encrypted, as the suite reads them.
csharp -r:"$repo/012_GardaTiaXmlManager/src/bin/Debug/GardaTia.XmlManager.dll" -e 'foreach (string f in System.IO.Directory.GetFiles("'"$dir"'/YawnBuster/Activities/YawnBuster Essentials/Info", "*.xml")) GardaTia.XmlManager.Utils.EncryptXML(f);'
# The help file, compiled from its pages.
mkdir -p "$dir/YawnBuster/Help"
help=$(mktemp -d) && cp Help/* "$help" && (cd "$help" && chmcmd YawnBuster.hhp >/dev/null 2>&1) && cp "$help/YawnBuster.chm" "$dir/YawnBuster/Help" && rm -rf "$help"
# What the installer package lays and registers beside the custom action: the add-in, the
# launcher, the gallery's tabs and the movies folder, the add-in's key under PowerPoint, and the
# install root of the PowerPoint stand-in, which the launcher starts: its powerpnt.exe runs the
# stand-in with a copy of the Mono runtime named POWERPNT, the name the setup looks for among the
# running processes.
cp -r "$repo/009_GardaTia/src/bin/Debug/." "$repo/003_SpawnUtility/src/bin/Debug/." "$dir"
mkdir -p "$dir/PowerPoint"
cp "$(readlink -f "$(command -v mono)")" "$dir/PowerPoint/POWERPNT"
printf '#!/bin/sh\nexec "$(dirname "$0")/POWERPNT" "%s/stubs/powerpnt/bin/Debug/powerpnt.exe" "$@"\n' "$repo" > "$dir/PowerPoint/powerpnt.exe"
chmod +x "$dir/PowerPoint/powerpnt.exe"
mkdir -p "$dir/YawnBuster/Activities/Assets" /usr/share/YawnBuster/swf
cp Assets/*.png "$dir/YawnBuster/Activities/Assets"
# One key a process: Mono saves each changed key from a timer of its own, and a process that ends
# while its timer thread sorts two of them dies of it now and then ("Failed to compare two elements").
csharp -e 'var k = Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"Software\Microsoft\Office\PowerPoint\Addins\GardaTia.Connect"); k.SetValue("LoadBehavior", 3); k.SetValue("Assembly", "'"$dir"'/GardaTia.Addin.dll"); k.SetValue("Class", "GardaTia.Connect");'
csharp -e 'Microsoft.Win32.Registry.LocalMachine.CreateSubKey(@"SOFTWARE\Microsoft\office\12.0\Powerpoint\InstallRoot").SetValue("Path", "'"$dir"'/PowerPoint/");'
cd "$dir"
# prm's Windows folders, which are relative to the working folder here: Mono (MONO_IOMAP=all)
# opens "C:\Temp\x" as C:/Temp/x but tests whether it exists under the literal name "C:\Temp\x",
# so a file that is tested that way gets a link of that name to its path (as c:\IPAddress.txt).
mkdir -p C:/Temp c:/ybtemp Macromed/Flash/FlashPlayerTrust
PATH="$dir:$PATH" MONO_IOMAP=all mono "$repo/stubs/InstallUtil/bin/Debug/InstallUtil.exe" "/target=$dir/" AddinSetupCustomAction.dll
# The custom action does not read how prm ended: without the core pack's trial licence the install
# has failed.
[ -f /usr/share/YawnBuster/Interactivities/YBEAB.lic ] || { echo "install.sh: the setup's custom action installed no core pack" >&2; exit 1; }
# The launcher's settings file, which prm installed.
[ ! -f C:/Temp/YBSettings.xml ] || ln -sf C:/Temp/YBSettings.xml 'C:\Temp\YBSettings.xml'
