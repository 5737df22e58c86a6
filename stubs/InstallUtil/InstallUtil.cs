// Stand-in for the .NET Framework's InstallUtil.exe (the host that runs an assembly's installer
// classes). Mono's installutil cannot host them: it gives the installers no InstallContext,
// refuses /name=value options and runs Install also for /u. Used as InstallUtil is:
//   InstallUtil [/u] [/name=value ...] assembly
// Each public [RunInstaller(true)] Installer of the assembly gets the options as its
// Context.Parameters; then Install and Commit run (Rollback when Install throws), or Uninstall.
// Exit code 0, or 1 when an installer throws.
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Configuration.Install;
using System.Reflection;

static class InstallUtil
{
    static int Main(string[] args)
    {
        bool uninstall = false;
        string assemblyPath = null;
        List<string> options = new List<string>();
        foreach (string arg in args)
        {
            string name = arg.Split('=')[0];
            // An option is /name or /name=value; an absolute path also starts with /.
            if ((arg.StartsWith("/") || arg.StartsWith("-")) && name.LastIndexOf('/') <= 0)
            {
                string option = arg.Substring(1);
                if (option == "u" || option == "uninstall")
                    uninstall = true;
                else
                    options.Add(option);
            }
            else
                assemblyPath = arg;
        }
        if (assemblyPath == null)
        {
            Console.Error.WriteLine("Usage: InstallUtil [/u] [/name=value ...] assembly");
            return 1;
        }

        Assembly assembly = Assembly.LoadFrom(assemblyPath);
        foreach (Type type in assembly.GetExportedTypes())
        {
            RunInstallerAttribute run = (RunInstallerAttribute)Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute));
            if (!typeof(Installer).IsAssignableFrom(type) || type.IsAbstract || run == null || !run.RunInstaller)
                continue;
            Installer installer = (Installer)Activator.CreateInstance(type);
            installer.Context = new InstallContext(null, options.ToArray());
            IDictionary state = new Hashtable();
            try
            {
                if (uninstall)
                {
                    installer.Uninstall(state);
                    Console.WriteLine("The uninstall has completed: " + type.FullName);
                }
                else
                {
                    try
                    {
                        installer.Install(state);
                    }
                    catch
                    {
                        installer.Rollback(state);
                        throw;
                    }
                    installer.Commit(state);
                    Console.WriteLine("The install has completed: " + type.FullName);
                }
            }
            catch (Exception ex)
            {
                Console.Error.WriteLine(type.FullName + ": " + ex.Message);
                return 1;
            }
        }
        return 0;
    }
}
