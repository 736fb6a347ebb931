/*
 * Runs the defragmenter code on small temporary folders instead of drives. DefragWrapperTests
 * analyses one folder through a subclass that records what the status and analysis callbacks
 * receive, and checks the cluster counts against the files it made. DefragManagerTests queues two
 * folder jobs on the shared DefragManager instance, waits for its Finished event, and checks the
 * order of the analysis events and whether Disk/DefragTime was set.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using HDDObserver.Implementation.DF;
using Xunit;

public class DefragWrapperTests : IDisposable
{
    /// <summary>
    /// xUnit creates a new instance of the class for each test, so each test gets its own random
    /// folder, which Dispose deletes.
    /// </summary>
    private readonly string folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());

    public DefragWrapperTests()
    {
        Directory.CreateDirectory(Path.Combine(folder, "sub"));
        File.WriteAllText(Path.Combine(folder, "a.txt"), "a");
        File.WriteAllText(Path.Combine(folder, "sub", "b.txt"), new string('b', 100));
        // This zero-length file must take no cluster: only a.txt and b.txt count among the
        // unfragmented ones.
        File.WriteAllBytes(Path.Combine(folder, "empty"), new byte[0]);
        // A byte, a hole of 1 MiB, a byte: two extents, so a fragmented file.
        using (FileStream sparse = File.Create(Path.Combine(folder, "sparse.bin")))
        {
            sparse.WriteByte(1);
            sparse.Seek(1 << 20, SeekOrigin.Begin);
            sparse.WriteByte(1);
        }
    }

    public void Dispose()
    {
        Directory.Delete(folder, true);
    }

    private class RecordingWrapper : DefragWrapper
    {
        /// <summary>
        /// Only the last status callback's data is kept, and the analysis callback's calls are
        /// counted.
        /// </summary>
        public DefragData Status;
        public int Analyzed;

        protected override void OnShowStatus(DefragData data) { Status = data; }
        protected override void OnShowAnalyze(DefragData data, DefragItem item) { Analyzed++; }
    }

    [Fact]
    public void AnalysisOfAFolderReportsItsClusters()
    {
        RecordingWrapper wrapper = new RecordingWrapper();
        Assert.Equal(0, wrapper.Run(folder, DefragWrapper.AnalyzeMode, 100, 0));
        Assert.Equal(folder, wrapper.currentDrive);
        Assert.Equal(folder, wrapper.Status.MountPoint);
        // a.txt and b.txt take a cluster each; the sparse file's clusters are the fragmented ones.
        Assert.True(wrapper.fragmentedClusters > 0);
        Assert.Equal(2u, wrapper.ClustersCount - (uint) wrapper.fragmentedClusters);
        Assert.Equal(wrapper.ClustersCount, wrapper.Status.CountAllClusters);
        Assert.Equal((ulong) wrapper.fragmentedClusters, wrapper.Status.CountFragmentedClusters);
        // Done equals to-do once the analysis has reported its last step.
        Assert.Equal(wrapper.Status.StepTodo, wrapper.Status.StepDone);
        // The analysis callback runs once for the whole folder, not once per file.
        Assert.Equal(1, wrapper.Analyzed);
    }
}

public class DefragManagerTests : IDisposable
{
    /// <summary>
    /// The tests read this setting to tell whether a completed analysis was recorded.
    /// </summary>
    private const string TimeKey = "Disk/DefragTime";
    private readonly string first = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
    private readonly string second = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
    private readonly List<string> order = new List<string>();
    /// <summary>
    /// Set by the manager's Finished handler; RunBoth blocks on it.
    /// </summary>
    private readonly ManualResetEvent done = new ManualResetEvent(false);

    public DefragManagerTests()
    {
        foreach (string folder in new[] { first, second })
        {
            Directory.CreateDirectory(folder);
            File.WriteAllText(Path.Combine(folder, "a.txt"), "a");
        }
        // An empty value must read back as DateTime.MinValue, which both tests rely on.
        AppSettings.SetValue(TimeKey, "");
    }

    public void Dispose()
    {
        Directory.Delete(first, true);
        Directory.Delete(second, true);
    }

    /// <summary>
    /// Handlers are added to the one shared manager and removed after the wait, so one test's
    /// handlers do not fire in the next; the 30-second wait fails the test if Finished never comes.
    /// </summary>
    private void RunBoth(EventHandler<DiskEventArgs> started)
    {
        EventHandler<DiskEventArgs> finished = (s, e) => order.Add("end " + e.Job.Drive);
        EventHandler allDone = (s, e) => done.Set();
        DefragManager manager = DefragManager.Instance();
        manager.AddAnalysisStarted(started);
        manager.AddAnalysisFinished(finished);
        manager.AddFinished(allDone);
        // Both jobs go in with one call, so the second waits in the queue while the first runs.
        manager.AddJobs(new[] { new DefragJob(first, JobPriority.Normal, 0.1, 50), new DefragJob(second, JobPriority.Normal, 0.1, 50) });
        Assert.True(done.WaitOne(30000));
        manager.RemoveAnalysisStarted(started);
        manager.RemoveAnalysisFinished(finished);
        manager.RemoveFinished(allDone);
        Assert.False(manager.IsBusy());
    }

    [Fact]
    public void RunsQueuedJobsOneAfterAnother()
    {
        RunBoth((s, e) => order.Add("start " + e.Job.Drive));
        // Each job's start and end must come before the next job starts.
        Assert.Equal(new[] { "start " + first, "end " + first, "start " + second, "end " + second }, order);
        Assert.NotEqual(DateTime.MinValue, AppSettings.GetValue(TimeKey, DateTime.MinValue));
    }

    [Fact]
    public void StopDropsTheQueueAndStopsTheRunningAnalysis()
    {
        // Stop is called inside the first job's start handler: the first job still ends, and the
        // second never starts.
        RunBoth((s, e) => { order.Add("start " + e.Job.Drive); DefragManager.Instance().Stop(false); });
        Assert.Equal(new[] { "start " + first, "end " + first }, order);
        // A stopped analysis is not recorded as done.
        Assert.Equal(DateTime.MinValue, AppSettings.GetValue(TimeKey, DateTime.MinValue));
    }
}
