/*
 * Runs as a background task that queues defragmentation jobs for drives whose last recorded defrag
 * is more than a week old, then blocks until the defrag manager reports it has finished. Before
 * queuing, it subscribes four handlers to the manager. Analysis start and finish set the drive's
 * analyzing flags and raise or clear a per-drive fragmentation notice. Progress updates, from
 * events and from a one-second poll, copy fragmentation and percent done into the drive object.
 * The isRunning flag is shared by Execute, the finished handler and Stop. The handlers are removed
 * once the wait ends or when no drive is due.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Windows.Forms;

using HDDObserver.Implementation.CS;
using HDDObserver.Implementation.DF;

public class FragmentationCheckTask : IRunnableTask
{
    /// <summary>
    /// Compared with TimeSpan.Days, which counts whole days only, so a drive needs at least 8 full
    /// days since its last defrag to be queued; 7 days 23 hours gives Days = 7 and is skipped.
    /// </summary>
    private const int MaxDaysSinceDefrag = 7;
    private bool isRunning;
    private DiskDrive[] drives;

    public string TaskName()
    {
        return "DrivesFragmentationCheckTask";
    }

    string ITask.GetName()
    {
        return this.TaskName();
    }

    public double Interval()
    {
        // The setting key is the task name plus "Interval", so
        // "DrivesFragmentationCheckTaskInterval", with 3600 when unset.
        return AppSettings.GetValue(this.TaskName() + "Interval", 3600);
    }

    double ITask.GetInterval()
    {
        return this.Interval();
    }

    /// <summary>
    /// Returns without doing anything when the fragmentation alert is off, when this task is
    /// already running, or when DefragManager.Instance().IsBusy() reports true.
    /// </summary>
    public void Execute()
    {
        if (!AlertSettings.IsEnabled("HddMOnFragmentationAlert"))
        {
            return;
        }
        if (this.isRunning)
        {
            return;
        }
        if (DefragManager.Instance().IsBusy())
        {
            return;
        }
        ErrorLogger.LogInfo("Starting fragmentation check...");
        // Set before any job is queued; only OnDefragFinished or Stop clears it, and the wait loop
        // below spins until one of them does.
        this.isRunning = true;
        // These subscriptions happen before AddJobs, so a Finished event from a job that ends
        // quickly still reaches OnDefragFinished and releases the wait loop.
        DefragManager.Instance().AddFinished(new EventHandler(this.OnDefragFinished));
        DefragManager.Instance().AddFragmentationChanged(new EventHandler<FragmentationEventArgs>(this.OnFragmentationChanged));
        DefragManager.Instance().AddAnalysisStarted(new EventHandler<DiskEventArgs>(this.OnAnalysisStarted));
        DefragManager.Instance().AddAnalysisFinished(new EventHandler<DiskEventArgs>(this.OnAnalysisFinished));
        this.drives = DiskDriveRegistry.GetInstance().GetDrives();
        List<DefragJob> jobs = new List<DefragJob>();
        for (int i = 0; i < this.drives.Length; i++)
        {
            DiskDrive drive = this.drives[i];
            char letter = drive.DriveLetter[0];
            // For a drive whose letter is 'c', the key is "DiskCDefragTime". When nothing is
            // stored, DateTime.MinValue makes the span huge, so that drive is always queued.
            DateTime lastDefragTime = AppSettings.GetValue("Disk" + letter.ToString().ToUpper() + "DefragTime", DateTime.MinValue);
            TimeSpan sinceLastDefrag = DateTime.Now - lastDefragTime;
            if (sinceLastDefrag.Days > MaxDaysSinceDefrag)
            {
                jobs.Add(new DefragJob(drive.DriveLetter, JobPriority.Normal, 0.1, 50));
            }
        }
        // With no drive due, Execute skips the wait and unsubscribes straight away, and isRunning
        // stays true afterwards.
        if (jobs.Count > 0)
        {
            DefragManager.Instance().AddJobs(jobs.ToArray());
            // The calling thread is held here; progress is pulled every second in addition to the
            // FragmentationChanged callbacks.
            while (this.isRunning)
            {
                this.ReportProgress(DefragManager.Instance().GetData());
                Thread.Sleep(1000);
            }
            ErrorLogger.LogInfo("Finished fragmentation check.");
        }
        // Fresh delegates work for removal because C# delegate equality compares target and
        // method, so each one matches the handler added above.
        DefragManager.Instance().RemoveFinished(new EventHandler(this.OnDefragFinished));
        DefragManager.Instance().RemoveFragmentationChanged(new EventHandler<FragmentationEventArgs>(this.OnFragmentationChanged));
        DefragManager.Instance().RemoveAnalysisStarted(new EventHandler<DiskEventArgs>(this.OnAnalysisStarted));
        DefragManager.Instance().RemoveAnalysisFinished(new EventHandler<DiskEventArgs>(this.OnAnalysisFinished));
    }

    void ITask.Execute()
    {
        this.Execute();
    }

    private void OnAnalysisFinished(object sender, DiskEventArgs e)
    {
        DiskDrive drive = DiskDriveRegistry.GetInstance().GetDrive(e.Job.Drive[0]);
        drive.IsAnalyzing = false;
        drive.IsAnalyzed = true;
        // If the alert is off or the drive is at or under the threshold, the drive's notice is
        // removed, so a notice clears once fragmentation drops.
        if (AlertSettings.IsEnabled("HddMOnFragmentationAlert") && drive.FragmentationPercent > AlertSettings.GetThreshold("HddMOnFragmentationAlert"))
        {
            NoticeBoard.Add(new ActionNotice(drive.DriveLetter + "FragmentationAlert", NoticeSeverity.Critical, Localizer.GetString(1710, "Fragmentation Alert", new object[0]), string.Format(Localizer.GetString(1711, "Logical Drive {0} fragmentation is critical: {1} %!", new object[0]), drive.DriveLetter, drive.FragmentationPercent), Localizer.GetString(1712, "Go to Defragmenter", new object[0]), new MethodInvoker(this.ShowDefragmenter)));
            return;
        }
        NoticeBoard.Remove(drive.DriveLetter + "FragmentationAlert");
    }

    private void ShowDefragmenter()
    {
        MainForm.NotifyNodesOfType(typeof(DefragPage), false, new string[0]);
    }

    private void OnAnalysisStarted(object sender, DiskEventArgs e)
    {
        DiskDriveRegistry.GetInstance().GetDrive(e.Job.Drive[0]).IsAnalyzing = true;
    }

    private void OnFragmentationChanged(object sender, FragmentationEventArgs e)
    {
        this.ReportProgress(DefragManager.Instance().GetData());
    }

    private void ReportProgress(DefragData data)
    {
        if (data == null)
        {
            return;
        }
        // Adding 1 to StepTodo keeps the divisor above zero. For example, StepDone 50 and StepTodo
        // 99 give 5000 / 100 = 50. The result is then clamped to 0..99, so 100 is never shown.
        int percentDone = (int)(data.StepDone * 100ul / (data.StepTodo + 1ul));
        if (percentDone >= 100)
        {
            percentDone = 99;
        }
        if (percentDone < 0)
        {
            percentDone = 0;
        }
        string mountPoint = data.MountPoint;
        // When there are no fragmented clusters, the method returns before touching the drive, so
        // its previous percentages stay in place.
        if (data.CountFragmentedClusters <= 0ul)
        {
            return;
        }
        // For example, 250 fragmented of 1000 clusters gives 0.25 * 100 = 25, truncated to int.
        int fragmentation = (int)((float)data.CountFragmentedClusters / data.CountAllClusters * 100f);
        if (fragmentation < 0)
        {
            return;
        }
        DiskDrive drive = DiskDriveRegistry.GetInstance().GetDrive(mountPoint[0]);
        drive.FragmentationPercent = fragmentation;
        drive.AnalyzingPercent = percentDone;
        ErrorLogger.LogInfo(string.Format("Defrag procents done: {0}, Fragmentation: {1}", percentDone, fragmentation));
    }

    private void OnDefragFinished(object sender, EventArgs e)
    {
        // Ends the wait loop in Execute, which then logs completion and unsubscribes.
        this.isRunning = false;
    }

    public bool IsEnabledByDefault()
    {
        return false;
    }

    bool ITask.IsEnabled()
    {
        return this.IsEnabledByDefault();
    }

    public bool CanStop()
    {
        return true;
    }

    public bool RunsInBackground()
    {
        return true;
    }

    /// <summary>
    /// Resets every drive's state flag and the running flag, which also ends the wait loop in Execute,
    /// and stops the defragmentation.
    /// </summary>
    public void Stop()
    {
        DiskDrive[] allDrives = DiskDriveRegistry.GetInstance().GetDrives();
        for (int i = 0; i < allDrives.Length; i++)
        {
            allDrives[i].IsAnalyzing = false;
        }
        this.isRunning = false;
        DefragManager.Instance().Stop(true);
    }

    public bool IsRunning()
    {
        return this.isRunning;
    }
}
