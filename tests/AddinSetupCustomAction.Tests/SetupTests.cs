using System;
using System.Collections;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using System.Xml;
using Microsoft.Win32;
using GardaTia.Tests;
using Xunit;

// The setup's custom action as the README's commands run it: setup/install.sh lays the install
// image into a folder and runs the action through InstallUtil; setup/uninstall.sh runs its
// uninstall. They change the all-users folder and the setup's registry key, so tests that change
// these take turns through a lock file.
public class SetupTests : IDisposable
{
    const string AllUsers = "/usr/share/YawnBuster";
    const string LockFile = "/tmp/YawnBuster.tests.lock";
    const string AppKey = @"SOFTWARE\Northwind Software\YawnBuster";
    static readonly string Repo = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../.."));
    readonly string _dir = Path.Combine(Path.GetTempPath(), "setup-" + Guid.NewGuid().ToString("N"));
    readonly FileStream _lock;

    public SetupTests()
    {
        for (int waited = 0; _lock == null; waited++)
        {
            try { _lock = new FileStream(LockFile, FileMode.CreateNew); }
            catch (IOException) { if (waited > 600) File.Delete(LockFile); Thread.Sleep(1000); }
        }
        if (Directory.Exists(AllUsers))
            Directory.Delete(AllUsers, true);
    }

    public void Dispose()
    {
        try { Run("rm", "-rf " + _dir); Run(Repo + "/tests/Shared/install.sh", ""); }
        finally { _lock.Dispose(); File.Delete(LockFile); }
        // Mono keeps the registry keys that this process has read (the suite reads the setup's key
        // when the custom action runs here) in memory: it forgets them, to read what the next
        // install writes.
        Type handlers = typeof(object).Assembly.GetType("Microsoft.Win32.KeyHandler");
        foreach (string field in new[] { "key_to_handler", "dir_to_handler" })
            ((Hashtable)handlers.GetField(field, BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).Clear();
    }

    static int Run(string program, string arguments)
    {
        using (Process p = Process.Start(new ProcessStartInfo(program, arguments) { UseShellExecute = false }))
        {
            if (!p.WaitForExit(300000)) { p.Kill(); return -1; }
            return p.ExitCode;
        }
    }

    [Fact]
    public void InstallRegistersTheApplicationAndInstallsTheCorePackThenUninstallRemovesThem()
    {
        Assert.Equal(0, Run(Repo + "/setup/install.sh", _dir));
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(AppKey))
        {
            Assert.Equal(_dir + "/", key.GetValue("ApplicationPath"));
            Assert.Equal(DateTime.Now.ToString("MM-dd-yyyy"), key.GetValue("ActivityBuilderKey"));
            XmlDocument packs = new XmlDocument();
            packs.Load((string)key.GetValue("IMPackMetaDataPath"));
            Assert.NotNull(packs.SelectSingleNode("/Packs/Pack[@Name='YawnBuster Essentials']"));
        }
        Assert.True(File.Exists(_dir + "/di_Blowfish.dll"));
        Assert.True(File.Exists(_dir + "/C:/Temp/YBSettings.xml"));

        Assert.Equal(0, Run(Repo + "/setup/uninstall.sh", _dir));
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(AppKey))
        {
            Assert.Null(key.GetValue("ApplicationPath"));
            Assert.Null(key.GetValue("IMPackMetaDataPath"));
        }
        Assert.False(Directory.Exists(_dir));
        Assert.False(File.Exists(AllUsers + "/AssemblyInfo.xml"));
    }

    [Fact]
    public void InstallThatFailsOrIsCancelledEndsAsAFailure()
    {
        // RegSvr32, which the custom action starts, is found on the PATH, as in the install folder.
        Environment.SetEnvironmentVariable("PATH", Repo + "/stubs/RegSvr32:" + Environment.GetEnvironmentVariable("PATH"));
        Directory.CreateDirectory(_dir);
        // A step fails: the install folder holds no install image to copy di_Blowfish.dll from.
        Assert.Equal(1, Run("mono", Repo + "/stubs/InstallUtil/bin/Debug/InstallUtil.exe /target=" + _dir + "/ " + Repo + "/001_AddinSetupCustomAction/src/bin/Debug/AddinSetupCustomAction.dll"));

        // PowerPoint is open (the stand-in, run by a copy of Mono named POWERPNT as the install
        // lays it) and the prompt to close it is closed without Try Again.
        Run("cp", "/usr/bin/mono " + _dir + "/POWERPNT");
        using (Process powerpnt = Process.Start(_dir + "/POWERPNT", Repo + "/stubs/powerpnt/bin/Debug/powerpnt.exe"))
        using (new Driver(f => { f.Close(); return true; }))
        {
            AddinSetupCustomAction.AddinSetupCustomAction setup = new AddinSetupCustomAction.AddinSetupCustomAction();
            setup.Context = new InstallContext(null, new[] { "target=" + _dir + "/" });
            try { Assert.Throws<InstallException>(() => setup.Install(new Hashtable())); }
            finally { powerpnt.Kill(); }
        }
    }
}
