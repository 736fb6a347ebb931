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
    private static ITask[] tasks;
    private static TrayIconManager trayIcon;
    private static HealthCheckTask hlChecker;
    private static HddActivityMonitor hddActivityThread;

    /// <summary>
    /// Entry point. STA is required because the process hosts Windows Forms and the tray icon on
    /// this thread.
    /// </summary>
    [STAThread]
    static void Main(string[] args)
    {
        ActivityLog.a("Program Start");

        ErrorLogger.d("Starting program...");

        ActivityLog.a("Log message written");

        bool appCreated;
        bool startupCheck = true;
        Thread thread;

        // The mutex is named per application and created owned; appCreated reports whether this
        // process made it, though the flow below goes on either way.
        using (System.Threading.Mutex mutex = new System.Threading.Mutex(true, string.Format("{0}.Mutex", "HDD Observer"), out appCreated))
        {
            LockHolder cl = new LockHolder();

            ActivityLog.a("Mutex initialized");

            // Service install and uninstall switches run alone and exit before any UI, listener
            // thread or tasks start.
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

            // The lock object must exist before the listener thread starts, since ListenForRemote
            // hands it to ServiceManager.Manage.
            cl.lockObject = new object();

            thread = new Thread(new ThreadStart(cl.ListenForRemote));
            thread.Start();
            // Yields the time slice so the listener thread can begin running before startup
            // continues.
            Thread.Sleep(0);

            try
            {
                Application.EnableVisualStyles();
                ActivityLog.a("Enabled visual styles");
                SkinManager.EnableFormSkinsIfNotVista();
                ActivityLog.a("Enabled skins");
                Application.DoEvents();
                ActivityLog.a("Done events");

                if (!Contains(args, "nocheck"))
                {
                    try
                    {
                        // If this call succeeds the process returns at once; only a thrown
                        // exception lets startup go on, logged as the fallback to listening.
                        RemoteClient.InvokeRemoteExecuter();
                    }
                    catch (Exception ex)
                    {
                        startupCheck = false;
                        ErrorLogger.c(ex);
                        ErrorLogger.d("RemAsker.Ask() failed. Begin to listen RemListener.Listen().");
                    }

                    if (startupCheck)
                        return;

                    // Registered only on the path where the check above failed, so messages reach
                    // the main form through umsg_OnMessage.
                    RemoteExecuter.Changed += new EventHandler(umsg_OnMessage);

                    try
                    {
                        RemoteListener.Start();
                    }
                    catch (Exception) { }
                }

                DiskDriveRegistry.a();
                ActivityLog.a("IPC client inited");

                // The log directory must exist before tasks or logging write into it.
                if (!Directory.Exists(LogPaths.s))
                    Directory.CreateDirectory(LogPaths.s);
                ActivityLog.a("App data dir created");

                if (AppSettings.a("IsFirstTimeStarted", true))
                    OptionsPanel.SetAutorunEnabled(true);
                ActivityLog.a("First time start checked");

                UnselectedItems.GetInstance(LogPaths.s);
                ActivityLog.a("Registry faker list loaded");

                EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
                LanguageService.Load();

                // Must run before the tray icon is built, because the constructor reads hlChecker
                // and hddActivityThread, which CreateTasks assigns.
                CreateTasks();
                ActivityLog.a("Task created");

                trayIcon = new TrayIconManager(hlChecker, hddActivityThread, Contains(args, "nohide"));
                ActivityLog.a("Tray icon created");
                LicensePage.RegisterClicked += (sender, e) => new cs().ShowDialog(MainForm.Instance);

                TaskManager pf = new TaskManager();
                ActivityLog.a("Task manager created");

                pf.AddErrorOccurred(new EventHandler<ExceptionEventArgs>(taskManager_ExceptionCatched));

                pf.AddTasks(tasks);

                ActivityLog.a("Waiting for lock...");
                // Blocks until the listener thread releases the shared lock; tasks start only if
                // the service reports ready, otherwise the program exits with no message loop.
                lock (cl.lockObject)
                {
                    ActivityLog.a("Lock aquired");

                    if (!ServiceManager.ServiceReady)
                    {
                        ActivityLog.a("Service not running");
                        return;
                    }

                    pf.Start2();
                }
                ActivityLog.a("Task manager started");

                ActivityLog.a("Splash closed");

                if (Contains(args, "nohide"))
                    trayIcon.ShowMainForm();
                else if (AppSettings.a("FirstStart", true))
                {
                    AppSettings.a("FirstStart", "false");
                    trayIcon.ShowMainForm();
                }
                else
                {
                    if (!AppSettings.a("HaveIcons", true))
                        trayIcon.CheckFirstTimeStart();

                    ActivityLog.a("Main form shown");
                }

                if (Contains(args, "defrag"))
                    MainForm.NotifyNodesOfType(typeof(DefragPage), true, new string[] { "defrag" });
                else if (Contains(args, "analyze"))
                    MainForm.NotifyNodesOfType(typeof(DefragPage), true, new string[] { "analyze" });
                else if (Contains(args, "regdefrag"))
                    MainForm.NotifyNodesOfType(typeof(RegistryDefragPage), true, new string[] { "regdefrag" });

                // Runs the message loop with no main form; it ends only when Application.Exit is
                // called, after which tasks are stopped and resources released.
                Application.Run();

                pf.Stop();
                UnselectedItems.SaveInstance();
                Application.DoEvents();
                ErrorLogger.d("Stoped.");
            }
            catch (ApplicationException ex)
            {
                ErrorLogger.c(ex.Message);
            }
            catch (Exception ex)
            {
                ErrorLogger.c(ex);
            }
        }
    }

    static void InstallService()
    {
        try
        {
            String[] ag = 
            {
                GetHDDObserverDaemonLocation()
            }
            ;

            ManagedInstallerClass.InstallHelper(ag);

            ProcessStartInfo p = new ProcessStartInfo("net", "start \"HDD Observer Service\"");
            p.CreateNoWindow = true;
            p.UseShellExecute = false;

            Process process = Process.Start(p);
            if (process != null)
            {
                process.WaitForExit();
            }
        }
        catch (Exception ex)
        {
            ErrorLogger.c(ex);
        }

        {
            try
            {
                // Removes the per-machine Run entry once the service is installed; any failure
                // here is ignored.
                using (Microsoft.Win32.RegistryKey startKey = Registry.LocalMachine.CreateSubKey("SOFTWARE\\Microsoft\\Windows\\CurrentVersion\\Run"))
                if (startKey.GetValue("HDD Observer") != null)
                    startKey.DeleteValue("HDD Observer");
            }
            catch (Exception) { }
        }
    }

    private static string GetHDDObserverDaemonLocation()
    {
        var a = System.Reflection.Assembly.GetExecutingAssembly().Location;
        var path = Path.Combine(Path.GetDirectoryName(a), @"HDDObserver.Service.exe");
        return path;
    }

    private static void UninstallService()
    {
        try
        {
            // The "/u" switch tells the installer helper to uninstall the service assembly.
            ManagedInstallerClass.InstallHelper(new[] {
                "/u", GetHDDObserverDaemonLocation()
            }
            );
        }
        catch (Exception ex) { ErrorLogger.c(ex); }
    }

    /// <summary>
    /// Case-insensitive match of a switch against every argument; an empty argument list returns
    /// false.
    /// </summary>
    static bool Contains(IEnumerable<string> args, string arg)
    {
        arg = arg.ToLower();

        foreach (string s in args)
            if (s.ToLower() == arg.ToLower()) return true;

        return false;
    }

    private static void taskManager_ExceptionCatched(object sender, ExceptionEventArgs e)
    {
        ErrorLogger.c(e.Error());
    }

    private static void umsg_OnMessage(object sender, EventArgs e)
    {
        MainForm.RestoreWindow();
    }

    private static void CreateTasks()
    {
        hlChecker = new HealthCheckTask();
        ActivityLog.a("HL task created");
        ReleaseResourcesTask rrt = new ReleaseResourcesTask();
        ActivityLog.a("ReleaseResource task created");
        TrialCheckTask trialtask = new TrialCheckTask();
        ActivityLog.a("Trial chack task created");
        JunkFilesTask cif = new JunkFilesTask();
        ActivityLog.a("JunkFiles task created");
        hddActivityThread = new HddActivityMonitor();
        ActivityLog.a("HDDActivity task created");
        LogDeleterTask ld = new LogDeleterTask();
        ActivityLog.a("LogDeleter task created");
        NewsCheckTask newstask = new NewsCheckTask();
        ActivityLog.a("NewsCheck task created");

        // Order here is the order handed to the task manager.
        tasks = new ITask[] {
            hddActivityThread ,
            hlChecker,
            ld,
            new FragmentationCheckTask(),
            rrt,
            cif,
            trialtask,
             newstask
        };
    }

    private sealed class LockHolder
    {
        public object lockObject;

        public void ListenForRemote()
        {
            ServiceManager.Manage(lockObject);
        }
    }
}
