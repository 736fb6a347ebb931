/*
 * Installs the service assembly with ManagedInstallerClass and checks its key under Services, then
 * uninstalls it and checks the key is gone.
 */
using System.Configuration.Install;
using Microsoft.Win32;
using Xunit;

public class ServiceInstallTests
{
    [Fact]
    public void InstallWritesTheServiceKeyAndUninstallRemovesIt()
    {
        string exe = typeof(ProjectInstaller).Assembly.Location;
        string keyPath = @"SYSTEM\CurrentControlSet\Services\HDD Observer Service";

        ManagedInstallerClass.InstallHelper(new[] { exe });
        using (RegistryKey key = Registry.LocalMachine.OpenSubKey(keyPath))
        {
            Assert.Equal(exe, key.GetValue("ImagePath"));
            // Start value 2 is the automatic start type.
            Assert.Equal(2, key.GetValue("Start"));
        }

        ManagedInstallerClass.InstallHelper(new[] { "/u", exe });
        Assert.Null(Registry.LocalMachine.OpenSubKey(keyPath));
    }
}
