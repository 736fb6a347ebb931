// Stand-in for System.Configuration.Install's ManagedInstallerClass under Mono, where it throws
// NotImplementedException and Installer runs no child installers.
using System.Collections;
using System.ComponentModel;
using System.IO;
using System.Reflection;

namespace System.Configuration.Install
{
    public static class ManagedInstallerClass
    {
        /// <summary>
        /// Runs the [RunInstaller(true)] installers of the assembly named last, and theirs in turn;
        /// "/u" uninstalls.
        /// </summary>
        public static void InstallHelper(string[] args)
        {
            bool uninstall = Array.IndexOf(args, "/u") >= 0;
            string path = Path.GetFullPath(args[args.Length - 1]);
            InstallContext context = new InstallContext();
            context.Parameters["assemblypath"] = path;
            foreach (Type type in Assembly.LoadFrom(path).GetExportedTypes())
            {
                RunInstallerAttribute run = (RunInstallerAttribute)Attribute.GetCustomAttribute(type, typeof(RunInstallerAttribute));
                if (run != null && run.RunInstaller && typeof(Installer).IsAssignableFrom(type))
                {
                    Run((Installer)Activator.CreateInstance(type), context, uninstall);
                }
            }
        }

        private static void Run(Installer installer, InstallContext context, bool uninstall)
        {
            installer.Context = context;
            if (uninstall)
            {
                installer.Uninstall(new Hashtable());
            }
            else
            {
                installer.Install(new Hashtable());
            }
            foreach (Installer child in installer.Installers)
            {
                Run(child, context, uninstall);
            }
        }
    }
}
