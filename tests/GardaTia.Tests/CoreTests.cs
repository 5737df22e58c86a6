/*
 * Unit tests for core helpers: the pack list found through a registry value, the log file writer,
 * the focus-border setting, and in-place encryption of XML files.
 */
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml;
using GardaTia;
using GardaTia.Logging;
using GardaTia.Resources;
using GardaTia.XmlManager;
using Microsoft.Win32;
using Xunit;

namespace GardaTia.Tests
{
    public class CoreTests
    {
        [Fact]
        public void PackPathsAreReadFromThePackListThatTheRegistryNames()
        {
            // A temporary pack list with one pack is named by the IMPackMetaDataPath value under
            // HKLM, at the key built from the Registry_Key_Path resource and the application name.
            // The finally block removes only that value.
            string dir = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
            Directory.CreateDirectory(dir);
            string list = Path.Combine(dir, "PackMetaData.xml");
            File.WriteAllText(list, "<Packs Description=\"d\"><Pack Name=\"Core\" Path=\"/packs/core\" Description=\"c\"/></Packs>");
            string keyPath = ResourceHandler.GetString("Registry_Key_Path") + "\\" + ResourceHandler.ApplicationName;
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyPath))
                key.SetValue("IMPackMetaDataPath", list);
            try
            {
                PacksRecord.InitializePackRecord();
                Assert.Equal("/packs/core", PacksRecord.GetPackPath("Core"));
                // A pack name not in the list gives an empty string, not null.
                Assert.Equal(string.Empty, PacksRecord.GetPackPath("Unknown"));
            }
            finally
            {
                using (RegistryKey key = Registry.LocalMachine.CreateSubKey(keyPath))
                    key.DeleteValue("IMPackMetaDataPath");
            }
        }

        [Fact]
        public void LogWritesAnEntryWithTheMessageAndTheThrowingMethod()
        {
            string logPath = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".log");
            // Log writes to whatever LogFilePath points at, here a new temporary file.
            LogManager.LogFilePath = logPath;
            LogManager.Log("first entry");
            try { throw new InvalidOperationException("broken"); }
            catch (Exception ex) { LogManager.Log(ex); }
            string text = File.ReadAllText(logPath);
            Assert.Contains("Message: first entry", text);
            Assert.Contains("Message: broken", text);
            // For an exception, the Source line names the type and method that threw, here this
            // test itself.
            Assert.Contains("Source: " + typeof(CoreTests).FullName + "." + nameof(LogWritesAnEntryWithTheMessageAndTheThrowingMethod), text);
        }

        [DllImport("user32.dll")]
        private static extern int SystemParametersInfo(uint uiAction, uint uiParam, out int pvParam, uint fWinIni);

        [Fact]
        public void AltKeyFixHidesTheFocusBorder()
        {
            // GetAltKeyFixed changes a system setting; the test reads the focus border height back
            // through Win32 and expects zero.
            ResourceHandler.GetAltKeyFixed();
            int height;
            SystemParametersInfo(0x2010, 0, out height, 0); // SPI_GETFOCUSBORDERHEIGHT
            Assert.Equal(0, height);
        }

        [Fact]
        public void XmlFileIsEncryptedThenDecryptedBack()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            string xml = "<Activity mode=\"quiz\"><Tab name=\"General\"/></Activity>";
            File.WriteAllText(path, xml);
            // Both calls rewrite the file at the same path and return true on success. After
            // encryption the element name no longer appears, and decryption gives back the exact
            // text.
            Assert.True(Utils.EncryptXML(path));
            string encrypted = File.ReadAllText(path);
            Assert.DoesNotContain("Activity", encrypted);
            Assert.True(Utils.DecryptXML(path));
            Assert.Equal(xml, File.ReadAllText(path));
        }

        [Fact]
        public void DecryptingAFileThatIsNotEncryptedFailsAndLeavesIt()
        {
            string path = Path.Combine(Path.GetTempPath(), Guid.NewGuid() + ".xml");
            File.WriteAllText(path, "<plain/>");
            // On a file that was never encrypted, DecryptXML returns false and the file stays as
            // it was.
            Assert.False(Utils.DecryptXML(path));
            Assert.Equal("<plain/>", File.ReadAllText(path));
        }
    }
}
