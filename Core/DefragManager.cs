using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;

namespace HDDObserver.Implementation.DF
{
    /// <summary>
    /// The priority of the thread that runs a job; the values are ThreadPriority's.
    /// </summary>
    public enum JobPriority
    {
        Lowest,
        BelowNormal,
        Normal,
        AboveNormal,
        Highest
    }

    /// <summary>
    /// A drive to analyse, the priority of its thread, the free space the engine keeps and its speed, in percent,
    /// and the engine's mode (DefragWrapper.AnalyzeMode unless given).
    /// </summary>
    public class DefragJob
    {
        public readonly string Drive;
        public readonly JobPriority Priority;
        public readonly double FreeSpace;
        public readonly int Speed;
        public readonly int Mode;

        public DefragJob(string drive, JobPriority priority, double freeSpace, int speed)
            : this(drive, priority, freeSpace, speed, DefragWrapper.AnalyzeMode)
        {
        }

        public DefragJob(string drive, JobPriority priority, double freeSpace, int speed, int mode)
        {
            this.Drive = drive;
            this.Priority = priority;
            this.FreeSpace = freeSpace;
            this.Speed = speed;
            this.Mode = mode;
        }
    }

    public class DiskEventArgs : EventArgs
    {
        public readonly DefragJob Job;

        public DiskEventArgs(DefragJob job)
        {
            this.Job = job;
        }
    }

    public class FragmentationEventArgs : EventArgs
    {
        public readonly DefragData Data;

        public FragmentationEventArgs(DefragData data)
        {
            this.Data = data;
        }
    }

    /// <summary>
    /// Runs queued jobs one at a time on a worker thread, analysing (or defragmenting) each drive through DefragWrapper,
    /// and tells its subscribers as each drive starts, progresses and ends, and when the queue is done.
    /// A drive analysed or defragmented to the end gets its Disk{letter}DefragTime setting.
    /// </summary>
    public unsafe class DefragManager
    {
        private static readonly DefragManager instance = new DefragManager();
        private readonly Queue<DefragJob> jobs = new Queue<DefragJob>();
        private readonly Runner wrapper;
        private bool busy;
        private DefragData data;

        private event EventHandler finished;
        private event EventHandler<FragmentationEventArgs> fragmentationChanged;
        private event EventHandler<DiskEventArgs> analysisStarted;
        private event EventHandler<DiskEventArgs> analysisFinished;

        private DefragManager()
        {
            this.wrapper = new Runner(this);
            // 2 while no engine runs, so that a stop asked meanwhile returns at once.
            *this.wrapper.running = 2;
        }

        public static DefragManager Instance()
        {
            return instance;
        }

        public void AddFinished(EventHandler handler) { this.finished += handler; }
        public void RemoveFinished(EventHandler handler) { this.finished -= handler; }
        public void AddFragmentationChanged(EventHandler<FragmentationEventArgs> handler) { this.fragmentationChanged += handler; }
        public void RemoveFragmentationChanged(EventHandler<FragmentationEventArgs> handler) { this.fragmentationChanged -= handler; }
        public void AddAnalysisStarted(EventHandler<DiskEventArgs> handler) { this.analysisStarted += handler; }
        public void RemoveAnalysisStarted(EventHandler<DiskEventArgs> handler) { this.analysisStarted -= handler; }
        public void AddAnalysisFinished(EventHandler<DiskEventArgs> handler) { this.analysisFinished += handler; }
        public void RemoveAnalysisFinished(EventHandler<DiskEventArgs> handler) { this.analysisFinished -= handler; }

        /// <summary>
        /// True from the queuing of jobs until the last one has ended.
        /// </summary>
        public bool IsBusy()
        {
            return this.busy;
        }

        /// <summary>
        /// The running job's figures, null before its engine first reports.
        /// </summary>
        public DefragData GetData()
        {
            return this.data;
        }

        public void AddJobs(DefragJob[] newJobs)
        {
            lock (this.jobs)
            {
                foreach (DefragJob job in newJobs)
                    this.jobs.Enqueue(job);
                if (this.busy)
                    return;
                this.busy = true;
            }
            Thread worker = new Thread(this.RunJobs);
            worker.IsBackground = true;
            worker.Start();
        }

        /// <summary>
        /// Drops the queued jobs and stops the running one; with wait, returns once its engine has stopped.
        /// </summary>
        public void Stop(bool wait)
        {
            lock (this.jobs)
            {
                this.jobs.Clear();
                this.wrapper.Stop(false);
            }
            if (wait)
                this.wrapper.Stop(true);
        }

        private void RunJobs()
        {
            while (true)
            {
                DefragJob job;
                lock (this.jobs)
                {
                    if (this.jobs.Count == 0)
                    {
                        *this.wrapper.running = 2;
                        this.data = null;
                        this.busy = false;
                        break;
                    }
                    job = this.jobs.Dequeue();
                    *this.wrapper.running = 0;
                }
                this.data = null;
                try
                {
                    Thread.CurrentThread.Priority = (ThreadPriority) job.Priority;
                    Raise(this.analysisStarted, new DiskEventArgs(job));
                    if (this.wrapper.Run(job.Drive, job.Mode, job.Speed, job.FreeSpace) == 0)
                        AppSettings.SetValue("Disk" + job.Drive[0].ToString().ToUpper() + "DefragTime", DateTime.Now.ToString("o", CultureInfo.InvariantCulture));
                }
                catch (Exception ex)
                {
                    ErrorLogger.LogError("Analysis of " + job.Drive + " failed: ", ex);
                }
                Raise(this.analysisFinished, new DiskEventArgs(job));
            }
            EventHandler handler = this.finished;
            if (handler != null)
                handler(this, EventArgs.Empty);
        }

        private void Raise<T>(EventHandler<T> handler, T e) where T : EventArgs
        {
            if (handler != null)
                handler(this, e);
        }

        /// <summary>
        /// The wrapper whose status the manager keeps and hands on.
        /// </summary>
        private class Runner : DefragWrapper
        {
            private readonly DefragManager manager;

            public Runner(DefragManager manager)
            {
                this.manager = manager;
            }

            protected override void OnShowStatus(DefragData data)
            {
                this.manager.data = data;
                this.manager.Raise(this.manager.fragmentationChanged, new FragmentationEventArgs(data));
            }
        }
    }
}
