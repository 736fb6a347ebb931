/*
 * Found by installer tools through RunInstaller(true), it adds a process installer for the account
 * and a service installer for the name and start mode.
 */
using System.ComponentModel;
using System.Configuration.Install;
using System.ServiceProcess;

/// <summary>Installs HDD Observer Service to start automatically as LocalSystem.</summary>
[RunInstaller(true)]
public class ProjectInstaller : Installer
{
    public ProjectInstaller()
    {
        ServiceProcessInstaller process = new ServiceProcessInstaller();
        process.Account = ServiceAccount.LocalSystem;
        ServiceInstaller service = new ServiceInstaller();
        // Uses the same constant ObserverService sets as its ServiceName, so the installed entry
        // matches the running service.
        service.ServiceName = ObserverService.Name;
        service.StartType = ServiceStartMode.Automatic;
        Installers.Add(process);
        Installers.Add(service);
    }
}
