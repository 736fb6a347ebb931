/*
 * Program entry point: takes a named mutex, handles the service install and uninstall switches,
 * then starts a thread that passes a shared lock object to ServiceManager.Manage. Unless "nocheck"
 * is given, RemoteClient.InvokeRemoteExecuter is called first, and when it returns without
 * throwing, Main exits before any UI is built. Otherwise the tasks, the tray icon and a
 * TaskManager are built in a fixed order. The task manager is started under the shared lock, and
 * only if ServiceManager.ServiceReady is true. Application.Run then drives the message loop until
 * exit, after which tasks are stopped and settings saved.
 */
using System;
using System.IO;
using System.Diagnostics;
using System.ServiceProcess;
using System.Configuration.Install;
using System.Windows.Forms;
using System.Collections.Generic;
using System.Reflection;
using System.Threading;
using System.Collections;
using DevExpress.Skins;
using Microsoft.Win32;
using Scaners.Base;

class Launcher
{
    /// <summary>
    /// Every task given to the TaskManager, filled by CreateTasks in the order they are added.
    /// </summary>
    private static ITask[] tasks;
    private static TrayIconManager trayIcon;
    /// <summary>
    /// These two are also kept outside the tasks array so that Main can pass them to the
    /// TrayIconManager constructor after CreateTasks has set them.
    /// </summary>
    private static HealthCheckTask healthChecker;
    private static HddActivityMonitor activityMonitor;

    [STAThread]
    static void Main(string[] args)
    {
        ActivityLog.Write("Program Start");

        ErrorLogger.LogInfo("Starting program...");

        ActivityLog.Write("Log message written");

        bool appCreated;
        bool startupCheck = true;
        Thread thread;

        // The mutex name is "HDD Observer.Mutex", and initiallyOwned is true. The mutex is
        // disposed only when the using block ends, which is when Main returns.
        using (System.Threading.Mutex mutex = new System.Threading.Mutex(true, string.Format("{0}.Mutex", "HDD Observer"), out appCreated))
        {
            // Carries the lock object to the listener thread, because a ThreadStart delegate takes
            // no arguments.
            LockHolder lockHolder = new LockHolder();

            ActivityLog.Write("Mutex initialized");

            // The service switches are matched case-insensitively by Contains. They return before
            // the lock object, the listener thread or any UI exists.
            if (Contains(args, "instserv"))
            {
                InstallService();
                return;
            }
            else if (Contains(args, "uninstserv"))
            {
                UninstallService();
                return;
            }

            // Set before the thread starts, because ListenForRemote reads lockObject when it runs.
            // Assigned later, the listener could hand null to ServiceManager.Manage.
            lockHolder.lockObject = new object();

            thread = new Thread(new ThreadStart(lockHolder.ListenForRemote));
            thread.Start();
            // Sleep(0) gives up the rest of this time slice, giving the listener thread a chance
            // to run before startup goes on.
            Thread.Sleep(0);

            try
            {
                Application.EnableVisualStyles();
                ActivityLog.Write("Enabled visual styles");
                SkinManager.EnableFormSkinsIfNotVista();
                ActivityLog.Write("Enabled skins");
                Application.DoEvents();
                ActivityLog.Write("Done events");

                // "nocheck" skips both the remote call and the start of RemoteListener.
                if (!Contains(args, "nocheck"))
                {
                    try
                    {
                        RemoteClient.InvokeRemoteExecuter();
                    }
                    catch (Exception ex)
                    {
                        // startupCheck stays true only when the remote call returned normally, and
                        // in that case Main returns just below.
                        startupCheck = false;
                        ErrorLogger.LogError(ex);
                        ErrorLogger.LogInfo("RemAsker.Ask() failed. Begin to listen RemListener.Listen().");
                    }

                    if (startupCheck)
                        return;

                    // Registered only on the path where the check above failed, so messages reach
                    // the main form through RemoteExecuter_Changed.
                    RemoteExecuter.Changed += new EventHandler(RemoteExecuter_Changed);

                    try
                    {
                        // Any failure to start the listener is swallowed, so startup goes on
                        // without it.
                        RemoteListener.Start();
                    }
                    catch (Exception) { }
                }

                DiskDriveRegistry.Connect();
                ActivityLog.Write("IPC client inited");

                // The Exists check only skips a needless call; CreateDirectory would also create
                // any missing parent folders.
                if (!Directory.Exists(LogPaths.DataFolder))
                    Directory.CreateDirectory(LogPaths.DataFolder);
                ActivityLog.Write("App data dir created");

                // With no stored value the default true counts as a first start, and autorun is
                // enabled. The flag is not cleared here; CheckFirstTimeStart writes it as false
                // later.
                if (AppSettings.GetValue("IsFirstTimeStarted", true))
                    OptionsPanel.SetAutorunEnabled(true);
                ActivityLog.Write("First time start checked");

                UnselectedItems.GetInstance(LogPaths.DataFolder);
                ActivityLog.Write("Registry faker list loaded");

                EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
                LanguageService.Load();

                // Must run before the tray icon is built, because the constructor reads healthChecker
                // and activityMonitor, which CreateTasks assigns.
                CreateTasks();
                ActivityLog.Write("Task created");

                trayIcon = new TrayIconManager(healthChecker, activityMonitor, Contains(args, "nohide"));
                ActivityLog.Write("Tray icon created");
                LicensePage.RegisterClicked += (sender, e) => new cs().ShowDialog(MainForm.Instance);

                TaskManager taskManager = new TaskManager();
                ActivityLog.Write("Task manager created");

                // The task manager reports task exceptions through this event, and the handler
                // only logs them.
                taskManager.AddErrorOccurred(new EventHandler<ExceptionEventArgs>(taskManager_ErrorOccurred));

                taskManager.AddTasks(tasks);

                ActivityLog.Write("Waiting for lock...");
                // This is the same object the listener thread passed to ServiceManager.Manage, so
                // startup waits here while that thread holds it. If the service is not ready, Main
                // returns without starting tasks or running the message loop.
                lock (lockHolder.lockObject)
                {
                    ActivityLog.Write("Lock aquired");

                    if (!ServiceManager.ServiceReady)
                    {
                        ActivityLog.Write("Service not running");
                        return;
                    }

                    taskManager.Start();
                }
                ActivityLog.Write("Task manager started");

                ActivityLog.Write("Splash closed");

                // With "nohide" the form is shown. On the first run (FirstStart missing or true),
                // the form is shown once and "false" is stored. On later runs CheckFirstTimeStart
                // runs only if HaveIcons is stored as false. Example: a second run with HaveIcons
                // never set reads the default true, so no window is shown.
                if (Contains(args, "nohide"))
                    trayIcon.ShowMainForm();
                else if (AppSettings.GetValue("FirstStart", true))
                {
                    AppSettings.SetValue("FirstStart", "false");
                    trayIcon.ShowMainForm();
                }
                else
                {
                    if (!AppSettings.GetValue("HaveIcons", true))
                        trayIcon.CheckFirstTimeStart();

                    ActivityLog.Write("Main form shown");
                }

                // Only the first match in this chain is sent to the pages. For example, "defrag
                // analyze" sends only "defrag".
                if (Contains(args, "defrag"))
                    MainForm.NotifyNodesOfType(typeof(DefragPage), true, new string[] { "defrag" });
                else if (Contains(args, "analyze"))
                    MainForm.NotifyNodesOfType(typeof(DefragPage), true, new string[] { "analyze" });
                else if (Contains(args, "regdefrag"))
                    MainForm.NotifyNodesOfType(typeof(RegistryDefragPage), true, new string[] { "regdefrag" });

                // Application.Run with no form returns only after Application.Exit or ExitThread.
                // The shutdown steps below run only when it returns normally.
                Application.Run();

                taskManager.Stop();
                UnselectedItems.SaveInstance();
                Application.DoEvents();
                ErrorLogger.LogInfo("Stoped.");
            }
            catch (ApplicationException ex)
            {
                ErrorLogger.ShowError(ex.Message);
            }
            catch (Exception ex)
            {
                ErrorLogger.LogError(ex);
            }
        }
    }

    /// <summary>
    /// Installs the service executable that sits next to this assembly, then runs "net start" for
    /// the service with no window and waits for it to exit. Failures are logged. The second block
    /// then runs in every case and removes the "HDD Observer" value from the machine-wide Run key.
    /// </summary>
    static void InstallService()
    {
        try
        {
            String[] installerArgs = 
            {
                GetHDDObserverDaemonLocation()
            }
            ;

            ManagedInstallerClass.InstallHelper(installerArgs);

            ProcessStartInfo startInfo = new ProcessStartInfo("net", "start \"HDD Observer Service\"");
            startInfo.CreateNoWindow = true;
            startInfo.UseShellExecute = false;

            Process process = Process.Start(startInfo);
            if (process != null)
            {
                process.WaitForExit();
            }
        }
        catch (Exception ex)
        {
            ErrorLogger.LogError(ex);
        }

        {
            try
            {
                // CreateSubKey opens the key, or creates it if it is missing, and needs write
                // access to HKEY_LOCAL_MACHINE. Any failure here, such as missing rights, is
                // ignored.
                using (Microsoft.Win32.RegistryKey startKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run"))
                if (startKey.GetValue("HDD Observer") != null)
                    startKey.DeleteValue("HDD Observer");
            }
            catch (Exception) { }
        }
    }

    private static string GetHDDObserverDaemonLocation()
    {
        var assemblyPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
        return Path.Combine(Path.GetDirectoryName(assemblyPath), @"HDDObserver.Service.exe");
    }

    private static void UninstallService()
    {
        try
        {
            // The "/u" argument makes InstallHelper uninstall the assembly at that path instead of
            // installing it.
            ManagedInstallerClass.InstallHelper(new[] {
                "/u", GetHDDObserverDaemonLocation()
            }
            );
        }
        catch (Exception ex) { ErrorLogger.LogError(ex); }
    }

    /// <summary>
    /// Compares lower-cased strings for an exact match. "NoHide" matches "nohide", but "-nohide" or
    /// "/nohide" does not.
    /// </summary>
    static bool Contains(IEnumerable<string> args, string arg)
    {
        arg = arg.ToLower();

        foreach (string s in args)
            if (s.ToLower() == arg.ToLower()) return true;

        return false;
    }

    private static void taskManager_ErrorOccurred(object sender, ExceptionEventArgs e)
    {
        ErrorLogger.LogError(e.Error());
    }

    /// <summary>
    /// Brings the main window back each time RemoteExecuter raises Changed.
    /// </summary>
    private static void RemoteExecuter_Changed(object sender, EventArgs e)
    {
        MainForm.RestoreWindow();
    }

    /// <summary>
    /// Creates each task and logs after each one. FragmentationCheckTask is created inline in the
    /// array without a log entry. Because TrialCheckTask's constructor subscribes to AppInfo, that
    /// subscription happens here.
    /// </summary>
    private static void CreateTasks()
    {
        healthChecker = new HealthCheckTask();
        ActivityLog.Write("HL task created");
        ReleaseResourcesTask releaseResourcesTask = new ReleaseResourcesTask();
        ActivityLog.Write("ReleaseResource task created");
        TrialCheckTask trialCheckTask = new TrialCheckTask();
        ActivityLog.Write("Trial chack task created");
        JunkFilesTask junkFilesTask = new JunkFilesTask();
        ActivityLog.Write("JunkFiles task created");
        activityMonitor = new HddActivityMonitor();
        ActivityLog.Write("HDDActivity task created");
        LogDeleterTask logDeleterTask = new LogDeleterTask();
        ActivityLog.Write("LogDeleter task created");
        NewsCheckTask newsCheckTask = new NewsCheckTask();
        ActivityLog.Write("NewsCheck task created");

        tasks = new ITask[] {
            activityMonitor ,
            healthChecker,
            logDeleterTask,
            new FragmentationCheckTask(),
            releaseResourcesTask,
            junkFilesTask,
            trialCheckTask,
             newsCheckTask
        };
    }

    private sealed class LockHolder
    {
        public object lockObject;

        public void ListenForRemote()
        {
            // Manage receives the same object that Main later locks before starting the task
            // manager.
            ServiceManager.Manage(lockObject);
        }
    }
}
