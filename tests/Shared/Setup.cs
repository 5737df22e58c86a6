using System;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Text;
using GardaTia.Resources;
using Microsoft.Win32;

namespace GardaTia.Tests
{
    /// <summary>
    /// What the install lays for the add-in: the core pack (a copy of setup/YawnBuster Essentials,
    /// since the gallery re-encrypts its templates in place), the pack list, the settings file,
    /// the shared gallery tabs, smartFlash.swf in the all-users folder as prm copies it there, and
    /// a trial licence as the licensing tests write it. The Flash player's shared objects go to a
    /// fresh folder. Linked into the test projects that run the add-in.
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
            File.Copy(Path.Combine(Repo, "setup", "temp", "smartFlash.swf"), Path.Combine(AppData, "smartFlash.swf"), true);
            AxShockwaveFlashObjects.AxShockwaveFlash.SharedObjectsFolder = NewFolder();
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
}
