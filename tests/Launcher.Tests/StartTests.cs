/*
 * Tests the launcher's start-up: whole-argument switch matching, the TaskManager loop with and
 * without the tray's monitoring toggle, a restart right after Stop, and waiting for the installed
 * service. Private launcher types are reached by name through reflection on TaskManager's
 * assembly. The assembly attribute turns off xunit's parallel runs, so tests sharing settings,
 * environment variables, the notice board and service registration run one at a time.
 */
using System;
using System.Collections.Generic;
using System.Configuration.Install;
using System.Diagnostics;
using System.IO;
using System.Reflection;
using System.Threading;
using Microsoft.Win32;
using Xunit;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

/// <summary>
/// The program's start: its switches, the service it waits for, and the task loop.
/// </summary>
public class StartTests
{
    private class CountingTask : ITask
    {
        public int Runs;
        public string GetName() { return "Counting"; }
        public void Execute() { Runs++; }
        public bool IsEnabled() { return false; }
        public double GetInterval() { return 0.5; }
        public bool RunsInBackground() { return false; }
    }

    /// <summary>A monitor that notes the threads it runs on, and adds a task from another thread while it stops.</summary>
    private class ThreadsTask : MonitorBase, ITask
    {
        public readonly List<int> Threads = new List<int>();
        public TaskManager Manager;
        public string GetName() { return "Threads"; }
        /// <summary>
        /// Each distinct managed thread id is noted under the lock; one entry after a restart shows
        /// that only one loop ran the task.
        /// </summary>
        public void Execute() { lock (Threads) if (!Threads.Contains(Thread.CurrentThread.ManagedThreadId)) Threads.Add(Thread.CurrentThread.ManagedThreadId); }
        public bool IsEnabled() { return false; }
        public double GetInterval() { return 0.5; }
        public bool RunsInBackground() { return false; }

        /// <summary>
        /// AddTasks is called from another thread while the manager stops, and the wait is capped
        /// at 300 ms so a blocked call cannot hang Stop.
        /// </summary>
        public override void Stop()
        {
            Thread adder = new Thread(() => Manager.AddTasks(new ITask[] { new CountingTask() }));
            adder.Start();
            adder.Join(300);
        }
    }

    private static Type LauncherType(string name)
    {
        return typeof(TaskManager).Assembly.GetType(name);
    }

    /// <summary>
    /// "NoHide" matches "nohide" despite case, "nohidden" only contains it and must not match, and
    /// empty arguments give false.
    /// </summary>
    [Theory]
    [InlineData(new[] { "NoHide", "analyze" }, "nohide", true)]
    [InlineData(new[] { "nohidden" }, "nohide", false)]
    [InlineData(new string[0], "nocheck", false)]
    public void SwitchesMatchWholeArgumentsInAnyCase(string[] args, string name, bool expected)
    {
        MethodInfo contains = LauncherType("Launcher").GetMethod("Contains", BindingFlags.NonPublic | BindingFlags.Static);
        Assert.Equal(expected, contains.Invoke(null, new object[] { args, name }));
    }

    [Fact]
    public void LoopRunsADueTaskAndNoneWhileMonitoringIsOff()
    {
        EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
        using (MainForm form = new MainForm(new DriveSnapshot[0]))
        {
            form.EnsureHandle();
            CountingTask task = new CountingTask();
            TaskManager manager = new TaskManager();
            manager.AddTasks(new ITask[] { task });
            manager.Start();
            // 1.5 seconds spans three of the task's 0.5 second intervals.
            Thread.Sleep(1500);
            Assert.True(task.Runs > 0);

            // Item 1 of the tray menu turns monitoring off; it is clicked again after Stop to turn
            // it back on.
            MainForm.BuildTrayMenuItems()[1].PerformClick();
            // The pause lets a run already under way finish before the count is taken.
            Thread.Sleep(600);
            int runs = task.Runs;
            Thread.Sleep(1500);
            manager.Stop();
            MainForm.BuildTrayMenuItems()[1].PerformClick();
            Assert.Equal(runs, task.Runs);
        }
    }

    [Fact]
    public void LoopStartedAgainRightAfterStopRunsAloneAndStopsItsMonitorsFirst()
    {
        TaskManager manager = new TaskManager();
        ThreadsTask task = new ThreadsTask { Manager = manager };
        manager.AddTasks(new ITask[] { task });
        manager.Start();
        Thread.Sleep(700);
        manager.Stop();
        // Start follows Stop at once; the threads from the first run are then cleared so only the
        // new loop's threads are counted.
        manager.Start();
        lock (task.Threads) task.Threads.Clear();
        Thread.Sleep(1500);
        manager.Stop();
        lock (task.Threads) Assert.Single(task.Threads);
    }

    [Fact]
    public void ServiceIsReadyOnceItRuns()
    {
        string exe = Path.Combine(Path.GetDirectoryName(typeof(TaskManager).Assembly.Location), "HDDObserver.Service.exe");
        ManagedInstallerClass.InstallHelper(new[] { exe });
        // The service process makes its IPC socket in its own TMPDIR, apart from a service the
        // other tests register in this process.
        string tmp = Environment.GetEnvironmentVariable("TMPDIR");
        // The service process gets its own TMPDIR, and the finally block restores the old value.
        Environment.SetEnvironmentVariable("TMPDIR", Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "service")).FullName);
        try
        {
            FieldInfo ready = LauncherType("ServiceManager").GetField("ServiceReady");
            Assert.False((bool)ready.GetValue(null));
            // Manage is invoked with a plain object argument, and ServiceReady must be true when
            // it returns.
            LauncherType("ServiceManager").GetMethod("Manage").Invoke(null, new object[] { new object() });
            Assert.True((bool)ready.GetValue(null));
        }
        finally
        {
            Environment.SetEnvironmentVariable("TMPDIR", tmp);
            // The finally block kills the process named by the registry's ProcessId and
            // uninstalls, even when an assert fails.
            object pid = Registry.LocalMachine.OpenSubKey(@"SYSTEM\CurrentControlSet\Services\HDD Observer Service").GetValue("ProcessId");
            if (pid != null)
                Process.GetProcessById(Convert.ToInt32(pid)).Kill();
            ManagedInstallerClass.InstallHelper(new[] { "/u", exe });
        }
    }
}
