using System;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Text;
using GardaTia.Resources;

namespace GardaTia.Tests
{
    /// <summary>
    /// The install as a user runs it: setup/install.sh lays the install image into a new folder and
    /// runs the setup's custom action, which installs the core pack with prm (the pack list, the
    /// settings, smartFlash.swf, the trial state and the trial licence). Linked into the test
    /// projects that run the add-in.
    /// </summary>
    internal static class Setup
    {
        internal static readonly string AppData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName);
        internal const string Core = "YawnBuster Essentials";

        // When the tests end (xunit unloads their domain), the last install goes with all that it
        // laid outside its folder.
        static Setup()
        {
            AppDomain.CurrentDomain.DomainUnload += (sender, e) => RunInstallScript("");
        }

        // An install that fails stops the test with its exit status and what it printed.
        static void RunInstallScript(string arguments)
        {
            using (Process install = Process.Start(new ProcessStartInfo(Path.Combine(Repo, "tests", "Shared", "install.sh"), arguments) { UseShellExecute = false, RedirectStandardOutput = true }))
            {
                string printed = install.StandardOutput.ReadToEnd();
                install.WaitForExit();
                if (install.ExitCode != 0)
                    throw new InvalidOperationException("tests/Shared/install.sh " + arguments + " exited with " + install.ExitCode + ":" + Environment.NewLine + printed);
            }
        }

        internal static string Repo
        {
            get
            {
                string dir = AppDomain.CurrentDomain.BaseDirectory;
                while (!Directory.Exists(Path.Combine(dir, "setup", Core)))
                    dir = Path.GetDirectoryName(dir.TrimEnd('/'));
                return dir;
            }
        }

        internal static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            return dir;
        }

        /// <summary>A fresh install whose trial began daysAgo days ago (30 days allowed): the setup's install date is set back.</summary>
        internal static void Install(int daysAgo = 0)
        {
            string dir = NewFolder();
            RunInstallScript(dir + " " + daysAgo);
            // Mono keeps the registry keys that a process has read in memory: this process forgets them,
            // to read what the install (another process) wrote.
            Type handlers = typeof(object).Assembly.GetType("Microsoft.Win32.KeyHandler");
            foreach (string field in new[] { "key_to_handler", "dir_to_handler" })
                ((System.Collections.Hashtable)handlers.GetField(field, BindingFlags.NonPublic | BindingFlags.Static).GetValue(null)).Clear();
            ResourceHandler.CommonPath = Path.Combine(dir, ResourceHandler.ApplicationName);
            GardaTia.Licensing.LicenseManager.init_LicenseVars();
        }

        /// <summary>
        /// An activity movie as the customisation form publishes it: the pack's Raise Hands movie
        /// holding the template's settings with the given question and solname.
        /// </summary>
        internal static string Publish(string question, string solname)
        {
            string info = Path.Combine(ResourceHandler.CommonPath, "Activities", Core, "Info", "Raise Hands.xml");
            string template = Path.Combine(NewFolder(), "template.xml");
            File.Copy(info, template);
            GardaTia.XmlManager.Utils.DecryptXML(template);
            string xml = File.ReadAllText(template).Replace("Which planet is known as the red planet?", question)
                .Replace("mode=\"Edit\"", "mode=\"Publish\" solname=\"" + solname + "\"");
            xml = xml.Substring(xml.IndexOf("<Activity", StringComparison.Ordinal));
            string data = Path.Combine(NewFolder(), "data");
            File.WriteAllText(data, "$$YB" + Convert.ToBase64String(Encoding.UTF8.GetBytes(xml)) + "YB$$");
            GardaTia.Swf.swfManager.OutPutFile = Path.Combine(Path.GetDirectoryName(data), Guid.NewGuid() + ".swf");
            GardaTia.Swf.swfManager.WriteXml(Path.Combine(ResourceHandler.CommonPath, "Activities", Core, "Binaries", "Raise Hands.swf"), data);
            return GardaTia.Swf.swfManager.OutPutFile;
        }

        internal static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }
    }
}
