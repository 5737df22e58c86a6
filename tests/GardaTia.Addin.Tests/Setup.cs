using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using GardaTia.Resources;
using Microsoft.Win32;

namespace GardaTia.Addin.Tests
{
    /// <summary>
    /// What the install lays for the add-in: the core pack (a copy of setup/YawnBuster Essentials,
    /// since the gallery re-encrypts its templates in place), the pack list, the settings file,
    /// the shared gallery tabs, and a trial licence as the licensing tests write it.
    /// </summary>
    internal static class Setup
    {
        internal static readonly string AppData = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData), ResourceHandler.ApplicationName);
        internal const string Core = "YawnBuster Essentials";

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

        internal static void InstallPack()
        {
            string root = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString(), ResourceHandler.ApplicationName);
            string pack = Path.Combine(root, "Activities", Core);
            Copy(Path.Combine(Repo, "setup", Core), pack);
            Directory.CreateDirectory(Path.Combine(root, "Activities", "Assets"));
            foreach (string tab in new[] { "tab_over.png", "tab_disable.png" })
                File.Copy(Path.Combine(pack, "Assets", "Quiz.png"), Path.Combine(root, "Activities", "Assets", tab));
            ResourceHandler.CommonPath = root;
            Directory.CreateDirectory(Path.Combine(AppData, "Packs"));
            Directory.CreateDirectory(Path.Combine(AppData, "swf"));
            string list = Path.Combine(AppData, "Packs", ResourceHandler.GetString("PackFileName"));
            File.WriteAllText(list, "<Packs Description=\"Installed packs\"><Pack Name=\"" + Core + "\" Path=\"" + pack + "\" Description=\"The essential activities.\"/></Packs>");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ResourceHandler.GetString("Registry_Key_Path") + "\\" + ResourceHandler.ApplicationName))
                key.SetValue("IMPackMetaDataPath", list);
            File.Copy(Path.Combine(Repo, "setup", "temp", "AssemblyInfo.xml"), Path.Combine(AppData, "AssemblyInfo.xml"), true);
        }

        /// <summary>A trial installed daysAgo days ago (30 days allowed), the core pack not activated.</summary>
        internal static void InstallTrial(int daysAgo)
        {
            string dir = Path.Combine(AppData, "Interactivities");
            Directory.CreateDirectory(dir);
            File.WriteAllText(Path.Combine(AppData, "Packs", ResourceHandler.GetString("PACK_INFO_XML_FILE")), "<PackInfo><Pack name=\"" + Core + "\"/></PackInfo>");
            string state = string.Join("\n", "[State]", "SerialKey=NA", "ActivationRequest=NA", "DeactivationRequest=NA", "SessionID=NA",
                "Extended_Days=NA", "Extended_Start_Date=NA", "MagicNo=NA", "<PackInfo>", Core + "=False$NA$False", "</PackInfo>") + "\n";
            File.WriteAllText(Path.Combine(dir, ResourceHandler.GetString("Software_TrialFileName")), new SuiteActivation.FileManager().Encrypt(state));
            DateTime today = DateTime.Today;
            string[] lines = { "YawnBuster", "Trial", "3.1=30 DAYS", "1.3=20 COUNT", "1.2=50 ACT", "1.5=" + today.Month + "/" + today.Day + "/" + today.Year + "-2",
                "1.4=20-2", "1.6=0-2", "1.7=0$", "1.8=0-2" };
            File.WriteAllText(Path.Combine(dir, ResourceHandler.GetString("Software_EABFileName")),
                "/*********Do not delete this file********/\r\n" + string.Join("\r\n", lines.Select(l => QuaneFen.Utils.Encrypt(l))) + "\r\n");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ResourceHandler.GetString("Registry_Key_Path") + "\\" + ResourceHandler.ApplicationName))
            {
                key.SetValue("Version", "1.0");
                key.SetValue("ActivityBuilderKey", today.AddDays(-daysAgo).ToString("MM-dd-yyyy"));
            }
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey("SOFTWARE"))
                key.SetValue(ResourceHandler.GetString("Registry_Install_Protection_Key_Name"), "1");
            Environment.CurrentDirectory = Path.GetTempPath();
            GardaTia.Licensing.LicenseManager.init_LicenseVars();
        }

        internal static T Field<T>(object o, string name)
        {
            return (T)o.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        private static void Copy(string from, string to)
        {
            Directory.CreateDirectory(to);
            foreach (string file in Directory.GetFiles(from))
                File.Copy(file, Path.Combine(to, Path.GetFileName(file)));
            foreach (string dir in Directory.GetDirectories(from))
                Copy(dir, Path.Combine(to, Path.GetFileName(dir)));
        }
    }

    /// <summary>
    /// Answers the message boxes and drives the dialogs the code under test opens, from a Windows
    /// Forms timer that ticks inside their modal loops. onForm gets each other visible form and
    /// returns true once it has acted on it.
    /// </summary>
    internal class Driver : IDisposable
    {
        public readonly List<string> Messages = new List<string>();
        public readonly List<string> Forms = new List<string>();
        private readonly Timer _timer = new Timer { Interval = 200 };
        private readonly HashSet<Form> _done = new HashSet<Form>();
        private readonly Func<Form, bool> _onForm;

        public Driver(Func<Form, bool> onForm)
        {
            _onForm = onForm;
            _timer.Tick += Tick;
            _timer.Start();
        }

        private void Tick(object sender, EventArgs e)
        {
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                // Acts once the form is shown: a click posted during Load would run inside it.
                if (!f.Visible || _done.Contains(f) || !(bool)typeof(Form).GetField("shown_raised", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f))
                    continue;
                if (f.GetType().Name == "MessageBoxForm")
                {
                    Messages.Add((string)f.GetType().GetField("msgbox_text", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(f));
                    _done.Add(f);
                    f.DialogResult = DialogResult.OK;
                }
                else if (_onForm(f))
                {
                    Forms.Add(f.GetType().Name);
                    _done.Add(f);
                }
            }
        }

        public void Dispose()
        {
            _timer.Stop();
            _timer.Dispose();
        }
    }
}
