// Stand-in for PowerPoint's add-in loading (no COM here): reads the add-ins registered under
// HKCU/HKLM\Software\Microsoft\Office\PowerPoint\Addins\<ProgId> (LoadBehavior with the "load at
// startup" bit 2, plus "Assembly" = the add-in's .dll path and optionally "Class" = its full type
// name, which COM's registry would otherwise give), creates the class found by its name or by its
// [ProgId] attribute, and calls its Extensibility.IDTExtensibility2 methods.
using System;
using System.Collections.Generic;
using System.IO;
using System.Reflection;
using System.Runtime.InteropServices;
using Extensibility;
using Microsoft.Win32;

namespace PowerPntStandIn
{
    internal class AddinLoader
    {
        internal const string AddinsKey = @"Software\Microsoft\Office\PowerPoint\Addins";
        private readonly List<IDTExtensibility2> _loaded = new List<IDTExtensibility2>();
        internal readonly List<string> Messages = new List<string>();

        internal void LoadAll(object application)
        {
            var seen = new HashSet<string>(StringComparer.OrdinalIgnoreCase);
            foreach (RegistryKey hive in new[] { Registry.CurrentUser, Registry.LocalMachine })
            {
                using (RegistryKey addins = hive.OpenSubKey(AddinsKey))
                {
                    if (addins == null)
                        continue;
                    foreach (string progId in addins.GetSubKeyNames())
                    {
                        if (!seen.Add(progId))
                            continue;
                        using (RegistryKey key = addins.OpenSubKey(progId))
                        {
                            int loadBehavior = Convert.ToInt32(key.GetValue("LoadBehavior", 0));
                            if ((loadBehavior & 2) == 0)
                                continue;
                            Load(application, progId, key.GetValue("Assembly") as string, key.GetValue("Class") as string);
                        }
                    }
                }
            }
        }

        private void Load(object application, string progId, string assemblyPath, string className)
        {
            try
            {
                if (string.IsNullOrEmpty(assemblyPath))
                    throw new InvalidOperationException("no Assembly value");
                if (Path.DirectorySeparatorChar == '/')
                    assemblyPath = assemblyPath.Replace('\\', '/');
                Assembly assembly = Assembly.LoadFrom(assemblyPath);
                Type type = FindType(assembly, progId, className);
                if (type == null)
                    throw new InvalidOperationException("no class " + (className ?? progId) + " in " + assemblyPath);
                var addin = (IDTExtensibility2)Activator.CreateInstance(type);
                Array custom = new object[0];
                // The third argument here is the registry ProgID string, where Office passes the
                // add-in's COMAddIn object.
                addin.OnConnection(application, ext_ConnectMode.ext_cm_Startup, progId, ref custom);
                _loaded.Add(addin);
                Messages.Add("Loaded add-in " + progId);
            }
            catch (Exception ex)
            {
                // A failing add-in is only recorded in Messages and written to standard error.
                // Office also clears the loaded bit of its LoadBehavior value, which this stub
                // leaves unchanged in the registry.
                Exception inner = ex is TargetInvocationException && ex.InnerException != null ? ex.InnerException : ex;
                Messages.Add("Could not load add-in " + progId + ": " + inner.Message);
                Console.Error.WriteLine("powerpnt: add-in " + progId + " not loaded: " + inner);
            }
        }

        private static Type FindType(Assembly assembly, string progId, string className)
        {
            if (!string.IsNullOrEmpty(className))
                return assembly.GetType(className);
            foreach (Type type in assembly.GetTypes())
            {
                if (!typeof(IDTExtensibility2).IsAssignableFrom(type) || type.IsAbstract)
                    continue;
                var attr = (ProgIdAttribute)Attribute.GetCustomAttribute(type, typeof(ProgIdAttribute));
                if ((attr != null && string.Equals(attr.Value, progId, StringComparison.OrdinalIgnoreCase))
                    || string.Equals(type.FullName, progId, StringComparison.OrdinalIgnoreCase))
                    return type;
            }
            return null;
        }

        /// <summary>
        /// This stub never calls OnAddInsUpdate, which Office calls when the set of loaded COM
        /// add-ins changes.
        /// </summary>
        internal void StartupComplete()
        {
            foreach (IDTExtensibility2 addin in _loaded)
                Call(() => { Array custom = new object[0]; addin.OnStartupComplete(ref custom); });
        }

        internal void Shutdown()
        {
            foreach (IDTExtensibility2 addin in _loaded)
            {
                Call(() => { Array custom = new object[0]; addin.OnBeginShutdown(ref custom); });
                Call(() => { Array custom = new object[0]; addin.OnDisconnection(ext_DisconnectMode.ext_dm_HostShutdown, ref custom); });
            }
            _loaded.Clear();
        }

        private static void Call(Action call)
        {
            try
            {
                call();
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine("powerpnt: add-in failed: " + ex);
            }
        }
    }
}
