/*
 * Measures total disk activity every second (interval 1.0) and publishes it as a load from 0 to
 * 100. Poll makes the Windows "% Idle Time" counter on first use, or reads busy times from
 * /proc/diskstats where that category is missing. It then turns idle time into load, scales and
 * clamps it, stores it and announces the update. When the ShowHddsActivity setting is off, Poll
 * raises the hidden event instead of measuring. Listeners subscribe through the synchronized add
 * and remove methods.
 */
using System;
using System.Diagnostics;
using System.IO;
using System.Runtime.CompilerServices;

public class HddActivityMonitor : MonitorBase, ITask
{
	[MethodImpl(MethodImplOptions.Synchronized)]
	public void AddActivityHidden(EventHandler handler)
	{
		this.activityHidden += handler;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void RemoveActivityHidden(EventHandler handler)
	{
		this.activityHidden -= handler;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void AddActivityShown(EventHandler handler)
	{
		this.activityShown += handler;
	}

	[MethodImpl(MethodImplOptions.Synchronized)]
	public void RemoveActivityShown(EventHandler handler)
	{
		this.activityShown -= handler;
	}

	public string GetName()
	{
		return "HddActivityMonitor";
	}

	string ITask.GetName()
	{
		return this.GetName();
	}

	public double GetInterval()
	{
		return 1.0;
	}

	double ITask.GetInterval()
	{
		return this.GetInterval();
	}

	public void Poll()
	{
		if (this.counter == null)
		{
			try
			{
				// Any exception during this setup sets Activity to -1 and ends the poll.
				this.counter = new PerformanceCounter("PhysicalDisk", "% Idle Time", "_Total", true);
				// Mono makes a counter of a category it lacks, and that counter reads 0; there the
				// busy time Linux keeps in /proc/diskstats gives the idle time.
				if (!PerformanceCounterCategory.Exists("PhysicalDisk"))
				{
					// The first read only records a baseline of busy time and tick count, so its
					// result, measured from zero, is dropped.
					this.ReadDiskStatsIdle();
					this.diskStats = true;
				}
			}
			catch
			{
				MeasurementTracker.Activity = -1f;
				return;
			}
		}
		bool showActivity = AppSettings.GetValue("ShowHddsActivity", true);
		if (!showActivity)
		{
			this.activityHidden?.Invoke(this, EventArgs.Empty);
			return;
		}
		this.activityShown?.Invoke(this, EventArgs.Empty);
		// Example: 70 percent idle gives a load of 30.
		float load = 100f - (this.diskStats ? this.ReadDiskStatsIdle() : this.counter.NextValue());
		// Example: a load of 30 with factor 1.5 gives 45; with factor 4 it gives 120, which is
		// clamped to 100 below.
		load *= MeasurementTracker.ActivityFactor;
		if (load < 0f)
		{
			load = 0f;
		}
		if (load > 100f)
		{
			load = 100f;
		}
		this.SetLoad(load);
		MeasurementTracker.Activity = load;
		EventBus.Instance().Publish(EventKind.ActivityUpdated);
	}

	void ITask.Execute()
	{
		this.Poll();
	}

	/// <summary>
	/// The idle percentage since the last call, from the milliseconds each whole disk was busy
	/// (field 13 of /proc/diskstats; partitions, which repeat their disk, are left out).
	/// </summary>
	private float ReadDiskStatsIdle()
	{
		long busy = 0L;
		foreach (string line in File.ReadAllLines("/proc/diskstats"))
		{
			string[] fields = line.Split(new char[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
			if (Directory.Exists("/sys/block/" + fields[2]))
			{
				busy += long.Parse(fields[12]);
			}
		}
		int now = Environment.TickCount;
		// Example: if busy time grows by 300 ms over 1000 ms elapsed, idle is 100 - 30 = 70.
		// Math.Max keeps the divisor at least 1 when no tick has passed. Several busy disks can
		// push idle below 0, and Poll then clamps the load.
		float idle = 100f - (busy - this.busyTime) * 100f / Math.Max(1, now - this.sampleTime);
		// These are saved so the next call can take the difference.
		this.busyTime = busy;
		this.sampleTime = now;
		return idle;
	}

	public float GetLoad()
	{
		return this.currentLoad;
	}

	public void SetLoad(float value)
	{
		this.currentLoad = value;
	}

	public bool IsEnabled()
	{
		// Returning false keeps this task out of the startup run, but the manager's cycles still
		// poll it.
		return false;
	}

	bool ITask.IsEnabled()
	{
		return this.IsEnabled();
	}

	public bool RunsInBackground()
	{
		// Poll runs on the manager's loop thread, not on the thread pool.
		return false;
	}

	bool ITask.RunsInBackground()
	{
		return this.RunsInBackground();
	}

	public void OnActivityHidden()
	{
		this.activityHidden?.Invoke(this, EventArgs.Empty);
	}

	public HddActivityMonitor()
	{
	}

	private PerformanceCounter counter;

	private EventHandler activityHidden;

	private EventHandler activityShown;

	private float currentLoad;

	private bool diskStats;

	private long busyTime;

	private int sampleTime;
}
