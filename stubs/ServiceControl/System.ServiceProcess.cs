// Stand-in for System.ServiceProcess under Mono, whose ServiceController throws
// NotImplementedException and whose ServiceBase.Run serves only under mono-service. A service is
// its key HKLM\SYSTEM\CurrentControlSet\Services\<name> in Mono's registry: ServiceInstaller
// writes ImagePath and Start there, ServiceController.Start runs ImagePath with mono, and
// ServiceBase.Run records the running process there as ProcessId once OnStart has returned.
using System.Collections;
using System.Configuration.Install;
using System.Diagnostics;
using System.Threading;
using Microsoft.Win32;

namespace System.ServiceProcess
{
    /// <summary>
    /// Only three states are defined here; the .NET enum also has StopPending, ContinuePending,
    /// PausePending and Paused.
    /// </summary>
    public enum ServiceControllerStatus
    {
        Stopped = 1,
        StartPending = 2,
        Running = 4
    }

    /// <summary>The values of the service key's Start.</summary>
    public enum ServiceStartMode
    {
        Boot = 0,
        System = 1,
        Automatic = 2,
        Manual = 3,
        Disabled = 4
    }

    /// <summary>
    /// Only LocalSystem is defined; the .NET enum also has LocalService, NetworkService and User.
    /// </summary>
    public enum ServiceAccount
    {
        LocalSystem = 2
    }

    public class ServiceController
    {
        internal const string ServicesKey = @"SYSTEM\CurrentControlSet\Services\";

        public ServiceController(string name)
        {
            ServiceName = name;
        }

        public string ServiceName { get; set; }

        /// <summary>Running while the process recorded under the service's key lives.</summary>
        public ServiceControllerStatus Status
        {
            // The registry is read on every call, whereas .NET's ServiceController caches the
            // status until Refresh is called.
            get
            {
                object processId = ReadValue("ProcessId");
                if (processId == null)
                {
                    return ServiceControllerStatus.Stopped;
                }
                try
                {
                    return Process.GetProcessById((int)processId).HasExited ? ServiceControllerStatus.Stopped : ServiceControllerStatus.Running;
                }
                catch (ArgumentException)
                {
                    return ServiceControllerStatus.Stopped;
                }
            }
        }

        /// <summary>
        /// Another process is launched even when one is already running, whereas .NET's Start
        /// throws InvalidOperationException for a service that is already running.
        /// </summary>
        public void Start()
        {
            if ((int)ReadValue("Start") == (int)ServiceStartMode.Disabled)
            {
                throw new InvalidOperationException(string.Format("Cannot start service {0} on computer '.'. The service is disabled.", ServiceName));
            }
            ProcessStartInfo start = new ProcessStartInfo("mono", "\"" + ReadValue("ImagePath") + "\"");
            start.UseShellExecute = false;
            Process.Start(start);
        }

        public void WaitForStatus(ServiceControllerStatus desiredStatus, TimeSpan timeout)
        {
            DateTime end = DateTime.Now + timeout;
            while (Status != desiredStatus)
            {
                if (DateTime.Now > end)
                {
                    // This throws System.TimeoutException; .NET's WaitForStatus throws
                    // System.ServiceProcess.TimeoutException, which is a different type.
                    throw new TimeoutException("Time out has expired and the operation has not been completed.");
                }
                Thread.Sleep(250);
            }
        }

        private object ReadValue(string name)
        {
            using (RegistryKey key = Registry.LocalMachine.OpenSubKey(ServicesKey + ServiceName))
            {
                if (key == null)
                {
                    throw new InvalidOperationException(string.Format("Service {0} was not found on computer '.'.", ServiceName));
                }
                return key.GetValue(name);
            }
        }
    }

    public class ServiceBase
    {
        public string ServiceName { get; set; }

        protected virtual void OnStart(string[] args)
        {
        }

        /// <summary>Starts the service in this process and serves until the process ends.</summary>
        public static void Run(ServiceBase service)
        {
            service.OnStart(new string[0]);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ServiceController.ServicesKey + service.ServiceName))
            {
                key.SetValue("ProcessId", Process.GetCurrentProcess().Id, RegistryValueKind.DWord);
            }
            Thread.Sleep(Timeout.Infinite);
        }
    }

    public class ServiceInstaller : Installer
    {
        public string ServiceName { get; set; }

        public ServiceStartMode StartType { get; set; }

        public override void Install(IDictionary stateSaver)
        {
            base.Install(stateSaver);
            using (RegistryKey key = Registry.LocalMachine.CreateSubKey(ServiceController.ServicesKey + ServiceName))
            {
                key.SetValue("ImagePath", Context.Parameters["assemblypath"]);
                key.SetValue("Start", (int)StartType, RegistryValueKind.DWord);
            }
        }

        public override void Uninstall(IDictionary savedState)
        {
            base.Uninstall(savedState);
            Registry.LocalMachine.DeleteSubKeyTree(ServiceController.ServicesKey + ServiceName, false);
        }
    }

    public class ServiceProcessInstaller : Installer
    {
        public ServiceAccount Account { get; set; }
    }
}
