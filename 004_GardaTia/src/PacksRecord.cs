using System;
using System.Collections.Generic;
using System.Xml;
using GardaTia.Resources;
using Microsoft.Win32;

namespace GardaTia
{
    /// <summary>
    /// The installed packs, read from the pack list (PackMetaData.xml) that the setup names in the
    /// registry value IMPackMetaDataPath: each Pack element gives a pack's Name and its Path.
    /// </summary>
    public static class PacksRecord
    {
        private static Dictionary<string, string> _packPaths = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);

        public static void InitializePackRecord()
        {
            _packPaths.Clear();
            string metaDataPath = null;
            RegistryKey appKey = Registry.LocalMachine.OpenSubKey(ResourceHandler.GetString("Registry_Key_Path") + "\\" + ResourceHandler.ApplicationName, false);
            if (appKey != null)
            {
                metaDataPath = Convert.ToString(appKey.GetValue("IMPackMetaDataPath"));
                appKey.Close();
            }
            XmlDocument doc = new XmlDocument();
            doc.Load(metaDataPath);
            foreach (XmlNode pack in doc.SelectNodes("//Packs/Pack"))
            {
                _packPaths[pack.Attributes["Name"].Value] = pack.Attributes["Path"].Value;
            }
        }

        public static string GetPackPath(string packName)
        {
            string path;
            return _packPaths.TryGetValue(packName, out path) ? path : string.Empty;
        }
    }
}
