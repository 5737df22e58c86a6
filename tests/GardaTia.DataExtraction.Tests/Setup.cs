using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using GardaTia.Resources;
using Microsoft.Win32;

namespace GardaTia.DataExtraction.Tests
{
    /// <summary>
    /// What the install lays for the add-in (as in GardaTia.Addin.Tests): a copy of the core pack,
    /// the pack list and the settings file; and smartFlash.swf in the all-users folder, as prm
    /// copies it there. The Flash player's shared objects go to a fresh folder.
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

        internal static string NewFolder()
        {
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            return dir;
        }

        internal static void InstallPack()
        {
            string root = Path.Combine(NewFolder(), ResourceHandler.ApplicationName);
            string pack = Path.Combine(root, "Activities", Core);
            Copy(Path.Combine(Repo, "setup", Core), pack);
            ResourceHandler.CommonPath = root;
            Directory.CreateDirectory(Path.Combine(AppData, "Packs"));
            Directory.CreateDirectory(Path.Combine(AppData, "swf"));
            string list = Path.Combine(AppData, "Packs", ResourceHandler.GetString("PackFileName"));
            File.WriteAllText(list, "<Packs Description=\"Installed packs\"><Pack Name=\"" + Core + "\" Path=\"" + pack + "\" Description=\"The essential activities.\"/></Packs>");
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ResourceHandler.GetString("Registry_Key_Path") + "\\" + ResourceHandler.ApplicationName))
                key.SetValue("IMPackMetaDataPath", list);
            File.Copy(Path.Combine(Repo, "setup", "temp", "AssemblyInfo.xml"), Path.Combine(AppData, "AssemblyInfo.xml"), true);
            File.Copy(Path.Combine(Repo, "setup", "temp", "smartFlash.swf"), Path.Combine(AppData, "smartFlash.swf"), true);
            AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder = NewFolder();
        }

        /// <summary>
        /// An activity movie as the customisation form publishes it: the pack's Raise Hands movie
        /// holding the template's settings with the given question and solname.
        /// </summary>
        internal static string Publish(string question, string solname)
        {
            string info = Path.Combine(ResourceHandler.CommonPath, "Activities", Core, "Info", "Raise Hands.xml");
            string xml = File.ReadAllText(info).Replace("Which planet is known as the red planet?", question)
                .Replace("mode=\"Edit\"", "mode=\"Publish\" solname=\"" + solname + "\"");
            xml = xml.Substring(xml.IndexOf("<Activity", StringComparison.Ordinal));
            string data = Path.Combine(NewFolder(), "data");
            File.WriteAllText(data, "$$YB" + Convert.ToBase64String(Encoding.ASCII.GetBytes(xml)) + "YB$$");
            GardaTia.Swf.swfManager.OutPutFile = Path.Combine(Path.GetDirectoryName(data), Guid.NewGuid() + ".swf");
            GardaTia.Swf.swfManager.WriteXml(Path.Combine(ResourceHandler.CommonPath, "Activities", Core, "Binaries", "Raise Hands.swf"), data);
            return GardaTia.Swf.swfManager.OutPutFile;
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
    /// Forms timer that ticks inside their modal loops (as in GardaTia.Addin.Tests). onForm gets
    /// each other visible form and returns true once it has acted on it.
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
            // Not while the code under test pumps messages itself (Application.DoEvents, as a form
            // does while it loads): a dialog closed then is gone before its own loop starts.
            if (new System.Diagnostics.StackTrace().ToString().Contains("Application.DoEvents"))
                return;
            foreach (Form f in Application.OpenForms.Cast<Form>().ToList())
            {
                if (!f.Visible || _done.Contains(f))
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

        /// <summary>Types the file name into Mono's file dialog (the form of a FileDialog) and presses Save.</summary>
        public static bool Save(Form f, string fileName)
        {
            FileDialog dialog = f.GetType().Name == "DialogForm" ? Field<object>(f, "owner") as FileDialog : null;
            if (dialog == null)
                return false;
            Field<ComboBox>(dialog, "fileNameComboBox").Text = fileName;
            f.BeginInvoke(new Action(Field<Button>(dialog, "openSaveButton").PerformClick));
            return true;
        }

        private static T Field<T>(object o, string name)
        {
            Type type = o is FileDialog ? typeof(FileDialog) : o.GetType();
            return (T)type.GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(o);
        }

        public void Dispose()
        {
            _timer.Stop();
            _timer.Dispose();
        }
    }
}
