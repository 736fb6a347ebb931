using System;
using System.ServiceProcess;
using Microsoft.Win32;

/// <summary>
/// A service's controller with its start type: GetStartType() reads and SetStartType(startType) writes the Start value
/// under HKLM\SYSTEM\CurrentControlSet\Services\&lt;name&gt;, by ServiceStartMode's names
/// ("Automatic", "Manual", "Disabled"…).
/// </summary>
public class WindowsService : ServiceController
{
    private readonly string keyPath;

    public WindowsService(string name)
        : base(name)
    {
        keyPath = @"SYSTEM\CurrentControlSet\Services\" + name;
    }

    public string GetStartType()
    {
        using (RegistryKey key = OpenKey(false))
        {
            return ((ServiceStartMode)(int)key.GetValue("Start")).ToString();
        }
    }

    public void SetStartType(string startType)
    {
        using (RegistryKey key = OpenKey(true))
        {
            key.SetValue("Start", (int)(ServiceStartMode)Enum.Parse(typeof(ServiceStartMode), startType), RegistryValueKind.DWord);
        }
    }

    private RegistryKey OpenKey(bool writable)
    {
        RegistryKey key = Registry.LocalMachine.OpenSubKey(keyPath, writable);
        if (key == null)
        {
            throw new InvalidOperationException(string.Format("Service {0} was not found on computer '.'.", ServiceName));
        }
        return key;
    }
}
