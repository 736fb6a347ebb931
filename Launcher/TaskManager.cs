/*
 * Runs registered tasks from one loop thread that wakes every 500 ms and counts cycles, so a task
 * with an interval of N seconds runs every 2N cycles. Runnable tasks instead start once the user
 * has been idle long enough and stop when input returns. Start runs the enabled tasks once and
 * launches the loop. Stop clears the running flag, after which the loop ends and stops every
 * monitor. The task list is shared with AddTasks and guarded by locking it, and each run locks its
 * task. Task errors go to the console and the error event.
 */
using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Threading;

public class TaskManager
{
    /// <summary>
    /// Layout passed to GetLastInputInfo: the struct size, then the tick count of the last input.
    /// </summary>
    [StructLayout(LayoutKind.Sequential)]
    internal struct LastInputInfo
    {
        public uint CbSize;
        public uint DwTime;
    }

    public TaskManager()
    {
        this.tasks = new List<ITask>();
        ErrorLogger.LogInfo("ThreadId in TaskManager.TaskManager(): " + Thread.CurrentThread.ManagedThreadId);
        // While the form's state is off, the loop sleeps without processing cycles, so the cycle
        // count pauses and scheduling resumes where it left off.
        MainForm.StateChanged += new EventHandler<ToggleEventArgs>(this.OnSettingsChanged);
    }

    private void OnSettingsChanged(object sender, ToggleEventArgs e)
    {
        this.tasksEnabled = e.Enabled;
    }

    public void Start()
    {
        if (this.running)
        {
            // A second Start while running is rejected rather than starting a second loop.
            throw new Exception("Task Manager is already running");
        }
        // A loop that Stop ended has yet to see it and stop its monitors: it ends before another starts.
        if (this.loopThread != null)
        {
            this.loopThread.Join();
        }
        // The flag is set before the thread exists, so the loop's condition holds on its first
        // check.
        this.running = true;
        // The startup run moves the cycle from 0 to 1 before the loop begins.
        this.RunStartupTasks();
        this.loopThread = new Thread(new ThreadStart(this.RunLoop));
        this.loopThread.Start();
    }

    private void RunLoop()
    {
        while (this.running)
        {
            if (this.tasksEnabled)
            {
                this.ProcessCycle();
            }
            Thread.Sleep(500);
        }
        // Runs on the loop thread once Stop has cleared the flag, at most 500 ms later.
        this.StopMonitors();
    }

    private void StopMonitors()
    {
        // A monitor that throws is reported, and the remaining monitors are still stopped.
        lock (this.tasks)
        foreach (object obj in this.tasks)
        {
            MonitorBase monitor = obj as MonitorBase;
            if (monitor != null)
            {
                try
                {
                    monitor.Stop();
                }
                catch (Exception exc)
                {
                    this.OnError(exc);
                }
            }
        }
    }

    public void Stop()
    {
        if (!this.running)
        {
            throw new Exception("Task Manager is already stopped");
        }
        this.running = false;
    }

    public void AddTasks(ITask[] newTasks)
    {
        lock (this.tasks)
        {
            this.tasks.AddRange(newTasks);
        }
    }

    private void RunStartupTasks()
    {
        lock (this.tasks)
        {
            foreach (ITask task in this.tasks)
            {
                if (task.IsEnabled())
                {
                    this.ExecuteTask(task);
                }
            }
            this.cycle += 1UL;
        }
    }

    private void ProcessCycle()
    {
        int idleSeconds = TaskManager.GetIdleSeconds();
        // A zero cycle means the startup tasks have not run yet.
        if (this.cycle == 0UL)
        {
            this.RunStartupTasks();
        }
        // Resetting to 1 keeps the increment below from wrapping to 0, which would rerun the
        // startup tasks.
        if (this.cycle == ulong.MaxValue)
        {
            this.cycle = 1UL;
        }
        lock (this.tasks)
        {
            foreach (ITask task in this.tasks)
            {
                double interval = task.GetInterval();
                IRunnableTask runnable = task as IRunnableTask;
                if (runnable != null)
                {
                    // A runnable task whose interval is no longer than the user's current idle
                    // time runs through ExecuteTask, and only while it is not yet running.
                    if (interval <= idleSeconds)
                    {
                        if (!runnable.IsRunning())
                        {
                            this.ExecuteTask(task);
                        }
                        continue;
                    }
                    // When the user is active, a runnable task is stopped once it can stop and
                    // is running.
                    if (runnable.CanStop() && runnable.IsRunning())
                    {
                        this.StopTask(runnable);
                    }
                    continue;
                }
                // Example: an interval of 1.0 runs every 2nd cycle, once a second. An interval of
                // 1.7 gives 3.4, truncated to every 3rd cycle. An interval of 0.3 gives 0.6, below
                // 1, so it runs every cycle. An interval of 86400 runs every 172800 cycles.
                if (interval == 0.0 || interval * 2.0 < 1.0 || this.cycle % (ulong)(interval * 2.0) == 0UL)
                {
                    this.ExecuteTask(task);
                }
            }
            this.cycle += 1UL;
        }
        ErrorLogger.LogInfo("Current cycle: " + this.cycle);
    }

    private void StopTask(IRunnableTask task)
    {
        try
        {
            task.Stop();
        }
        catch (Exception exc)
        {
            this.OnError(exc);
        }
    }

    private void ExecuteTask(ITask task)
    {
        // For background tasks this lock covers only the queuing. The run itself locks the task
        // again on the pool thread, and while that run holds the lock, the loop waits here.
        lock (task)
        {
            try
            {
                if (task.RunsInBackground())
                {
                    ThreadPool.QueueUserWorkItem(new WaitCallback(this.ExecuteQueued), task);
                }
                else
                {
                    task.Execute();
                    // Logged only after Execute returns; a throw goes to OnError instead.
                    ActivityLog.Write(string.Format("Task {0} executed", task.GetName()), new object[0]);
                }
            }
            catch (Exception exc)
            {
                this.OnError(exc);
            }
        }
    }

    private void ExecuteQueued(object state)
    {
        lock (state)
        {
            try
            {
                ((ITask)state).Execute();
                ActivityLog.Write(string.Format("Task {0} executed", ((ITask)state).GetName()), new object[0]);
            }
            catch (Exception exc)
            {
                this.OnError(exc);
            }
        }
    }

    private void OnError(Exception error)
    {
        Console.WriteLine(error);
        if (this.errorOccurred != null)
        {
            this.errorOccurred.Invoke(this, new ExceptionEventArgs(error));
        }
    }

    /// <summary>
    /// Returns whole seconds since the last user input, or 0 when the call fails.
    /// </summary>
    private static int GetIdleSeconds()
    {
        int tickCount = Environment.TickCount;
        int result = 0;
        TaskManager.LastInputInfo info = default(TaskManager.LastInputInfo);
        info.CbSize = (uint)Marshal.SizeOf(info);
        info.DwTime = 0U;
        if (TaskManager.GetLastInputInfo(ref info))
        {
            // Example: tick 125000 with the last input at 65000 gives 60000 ms, which is 60
            // seconds after the division below.
            result = tickCount - (int)info.DwTime;
        }
        return result / 1000;
    }
    [DllImport("user32.dll", EntryPoint = "GetLastInputInfo")]
    private static extern bool GetLastInputInfo(ref TaskManager.LastInputInfo info);

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void AddErrorOccurred(EventHandler<ExceptionEventArgs> handler)
    {
        this.errorOccurred += handler;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void RemoveErrorOccurred(EventHandler<ExceptionEventArgs> handler)
    {
        this.errorOccurred -= handler;
    }
    /// <summary>
    /// Also serves as the lock for every pass over the tasks.
    /// </summary>
    private readonly List<ITask> tasks;
    private Thread loopThread;
    private bool running;
    private bool tasksEnabled = true;
    /// <summary>
    /// Counts 500 ms loop passes and sets which interval tasks are due.
    /// </summary>
    private ulong cycle;
    private EventHandler<ExceptionEventArgs> errorOccurred;
}
