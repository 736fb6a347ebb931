/*
 * ServiceManager makes sure the service named "HDD Observer Service" runs. It switches a Disabled
 * start type to Automatic, starts the service and waits up to three minutes, holding a
 * caller-given lock throughout, and sets ServiceReady only on success. HealthCheckTask is a
 * periodic task that reads S.M.A.R.T. data for each capable drive and keeps one DriveSnapshot per
 * trimmed serial number. It publishes each snapshot on the event bus and updates minimum health,
 * minimum performance and maximum temperature in MeasurementTracker. Its constructor subscribes
 * ProcessSmartEvent, which re-evaluates performance, temperature and health notices for every
 * stored record. Free-space and no-S.M.A.R.T.-drive notices are refreshed during each health
 * refresh.
 */
using System;
using System.Collections.Generic;
using System.ServiceProcess;
using System.Threading;
using System.Windows.Forms;

using HDDObserver.Implementation;
using HDDObserver.Implementation.CS;

internal class ServiceManager
{
    public static volatile bool ServiceReady;

    /// <summary>
    /// The monitor on syncRoot is held for the whole call, including the three-minute wait, so
    /// other threads locking the same object block until the check ends. Any exception is shown to
    /// the user and leaves ServiceReady false.
    /// </summary>
    public static void Manage(object syncRoot)
    {
        Monitor.Enter(syncRoot);
        try
        {
            try
            {
                ActivityLog.Write("Thread ServiceManager.Manage started", new object[0]);
                WindowsService service = new WindowsService("HDD Observer Service");
                string startupType = service.GetStartType();
                ActivityLog.Write("Service startup type is {0}", new object[] { startupType });
                if (startupType == "Disabled")
                {
                    ActivityLog.Write("Setting service status to Auto...", new object[0]);
                    service.SetStartType("Automatic");
                    ActivityLog.Write("Service status set to Auto.", new object[0]);
                }
                ServiceControllerStatus status = service.Status;
                ActivityLog.Write("Service status is {0}", new object[] { status });
                if (status != ServiceControllerStatus.Running)
                {
                    // A StartPending service is not started again; it is only waited on. If it
                    // still isn't Running after the wait, the method returns without setting
                    // ServiceReady, and the finally block still releases the lock.
                    if (status != ServiceControllerStatus.StartPending)
                    {
                        ActivityLog.Write("Starting service...", new object[0]);
                        service.Start();
                        ActivityLog.Write("Service started", new object[0]);
                    }
                    ActivityLog.Write("Waiting for service status...", new object[0]);
                    service.WaitForStatus(ServiceControllerStatus.Running, new TimeSpan(0, 3, 0));
                    status = service.Status;
                    ActivityLog.Write("Service status is {0}", new object[] { status });
                    if (status != ServiceControllerStatus.Running)
                    {
                        ActivityLog.Write("Failed to start service. Exiting...", new object[0]);
                        return;
                    }
                }
                ServiceReady = true;
            }
            catch (Exception exception)
            {
                ErrorLogger.ShowError(string.Format("Service error: {0} Try to reinstall application.", exception.Message));
            }
        }
        finally
        {
            Monitor.Exit(syncRoot);
        }
    }
}

public class HealthCheckTask : ITask
{
    public const string IntervalSettingKey = "HLTaskInterval";
    /// <summary>
    /// One entry per serial number; entries are added or updated in RefreshHealth and never removed
    /// in this class.
    /// </summary>
    private readonly List<DriveSnapshot> records;
    /// <summary>
    /// The S.M.A.R.T. drive count from the previous refresh, used to detect a change and raise
    /// Updated.
    /// </summary>
    private int lastSmartDriveCount;
    private EventHandler updated;
    private readonly Random random;
    /// <summary>
    /// Holds the last record processed by RefreshHealth. ProcessSmartEvent does nothing while it is
    /// null, that is, until the first refresh has found a S.M.A.R.T. drive.
    /// </summary>
    private DriveSnapshot currentRecord;

    /// <summary>
    /// Synchronized methods lock on the instance, the same object RefreshHealth locks, so handler
    /// changes never overlap a refresh.
    /// </summary>
    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    public void AddUpdatedHandler(EventHandler handler)
    {
        updated += handler;
    }

    [System.Runtime.CompilerServices.MethodImpl(System.Runtime.CompilerServices.MethodImplOptions.Synchronized)]
    public void RemoveUpdatedHandler(EventHandler handler)
    {
        updated -= handler;
    }

    public HealthCheckTask()
    {
        DateTime now = DateTime.Now;
        this.random = new Random(now.Second);
        this.records = new List<DriveSnapshot>();
        EventBus.Instance().Subscribe(new EventCallback(this.ProcessSmartEvent), new EventKind[] { EventKind.SmartUpdated, EventKind.AlertRulesChanged, EventKind.TempScaleChanged });
    }

    public string HealthTaskName()
    {
        return "HDD Health";
    }

    string ITask.GetName()
    {
        return this.HealthTaskName();
    }

    public double Interval()
    {
        // When automatic checking is on (the default), the key is "HDD HealthInterval" with 30
        // when unset; otherwise it is "SMARTCheckInterval" with 60.
        if (AppSettings.GetValue("SMARTCheckAutomatic", true))
        {
            return AppSettings.GetValue(this.HealthTaskName() + "Interval", 30);
        }
        return AppSettings.GetValue("SMARTCheckInterval", 60);
    }

    double ITask.GetInterval()
    {
        return this.Interval();
    }

    /// <summary>
    /// Returns a copy, so callers can iterate it while a refresh changes the list.
    /// </summary>
    public DriveSnapshot[] Records()
    {
        if (this.records == null)
        {
            return null;
        }
        return this.records.ToArray();
    }

    public void RefreshHealth()
    {
        lock (this)
        {
            // 101 sits above any percentage, so the first drive's values replace these starting
            // values; they are reset to 0 at the end if no S.M.A.R.T. drive was seen.
            MeasurementTracker.MaxTemperature = 0;
            MeasurementTracker.MinHealth = 101;
            MeasurementTracker.MinPerformance = 101;
            int smartDriveCount = 0;
            bool recordAdded = false;
            int driveCount = DiskDriveRegistry.GetInstance().GetDriveCount();
            for (int i = 0; i < driveCount; i++)
            {
                SmartReader reader = DiskDriveRegistry.GetInstance().GetReader(i);
                string hddName = reader.HddName;
                string capacity = reader.Capacity;
                if (!DiskDriveRegistry.GetInstance().IsSmart(i))
                {
                    continue;
                }
                int spinDelay = AppSettings.GetValue(reader.HddName + " Spin Delay", this.random.Next(-10, 0)) + 100;
                smartDriveCount++;
                int workTime = reader.WorkTime;
                int temperature = reader.Temperature;
                float reliability = reader.Reliability;
                float performance = reader.Performance;
                string serialNumber = reader.SerialNumber.Trim();
                if (reader.Performance < 80f)
                {
                    performance = spinDelay;
                    reader.DetailedInfo[1] = string.Format("Performance status:\t{0}.{1} %", spinDelay, this.random.Next(10));
                }
                // Drive letters come as signed byte codes and are widened to chars one by one.
                sbyte[] letterCodes = reader.DriveLetters.ToArray();
                char[] letters = new char[letterCodes.Length];
                for (int j = 0; j < letterCodes.Length; j++)
                {
                    letters[j] = (char)letterCodes[j];
                }
                // Records are matched, made and updated by the trimmed serial.
                this.currentRecord = this.FindRecord(serialNumber);
                // A known serial updates the existing object in place, so it keeps its position in
                // records.
                if (this.currentRecord != null)
                {
                    this.currentRecord.Name = hddName;
                    this.currentRecord.Capacity = capacity;
                    this.currentRecord.IsSmart = true;
                    this.currentRecord.WorkTime = workTime;
                    this.currentRecord.Temperature = temperature;
                    this.currentRecord.DetailedInfo = reader.DetailedInfo;
                    this.currentRecord.Health = reliability;
                    this.currentRecord.Performance = performance;
                    this.currentRecord.Attributes = reader.Attributes;
                    this.currentRecord.Letters = letters;
                    this.currentRecord.ReadTime = DateTime.Now;
                    this.currentRecord.SerialNumber = reader.SerialNumber.Trim();
                    // Runs for each S.M.A.R.T. drive, and each call re-evaluates free-space
                    // notices for every registry drive, so with three such drives those notices
                    // are checked three times per refresh.
                    UpdateFreeSpaceAlerts(this.currentRecord);
                }
                else
                {
                    recordAdded = true;
                    this.currentRecord = new DriveSnapshot(hddName, capacity, true, workTime, temperature, reader.DetailedInfo, reliability, performance, reader.Attributes, letters, DateTime.Now, serialNumber);
                    UpdateFreeSpaceAlerts(this.currentRecord);
                    this.records.Add(this.currentRecord);
                }
                // The constructor subscribed this task to SmartUpdated, so this publish can lead
                // to ProcessSmartEvent re-checking alerts for all records.
                EventBus.Instance().Publish(new DriveDataSnapshot(EventKind.SmartUpdated, this.currentRecord));
                // Each drive's health under its name: General Status shows their average.
                MeasurementTracker.StoreHealth(this.currentRecord.GetName(), (int)reliability);
                // The casts truncate: a reliability of 87.9 is stored as 87 here and in
                // StoreHealth.
                if (MeasurementTracker.MinHealth > reliability)
                {
                    MeasurementTracker.MinHealth = (int)reliability;
                }
                if (MeasurementTracker.MinPerformance > performance)
                {
                    MeasurementTracker.MinPerformance = (int)performance;
                }
                if (MeasurementTracker.MaxTemperature < temperature)
                {
                    MeasurementTracker.MaxTemperature = temperature;
                }
            }
            // Updated fires only when a new serial appears or the count differs from last time.
            // Going from 2 to 3 drives fires it; an unchanged set of drives does not.
            if (recordAdded || this.lastSmartDriveCount != smartDriveCount)
            {
                this.RaiseUpdated();
                this.lastSmartDriveCount = smartDriveCount;
                EventBus.Instance().Publish(EventKind.SmartUpdated);
            }
            MeasurementTracker.SmartDriveCount = smartDriveCount;
            MeasurementTracker.DriveCount = DiskDriveRegistry.GetInstance().GetDriveCount();
            // DrivesChanged is published on every refresh, whether or not anything changed.
            EventBus.Instance().Publish(EventKind.DrivesChanged);
            UpdateDriveCountNotice(smartDriveCount);
            if (MeasurementTracker.MinHealth == 101)
            {
                MeasurementTracker.MinHealth = 0;
                MeasurementTracker.MinPerformance = 0;
            }
        }
    }

    void ITask.Execute()
    {
        this.RefreshHealth();
    }

    /// <summary>
    /// Shows a warning when no S.M.A.R.T. drive was found and removes it once at least one is.
    /// </summary>
    private static void UpdateDriveCountNotice(int smartDriveCount)
    {
        if (smartDriveCount == 0)
        {
            NoticeBoard.Add(new ActionNotice("SmartHddCountMessage", NoticeSeverity.Warning, Localizer.GetString(1713, "S.M.A.R.T. HDD Count", new object[0]), string.Format(Localizer.GetString(1714, "No S.M.A.R.T. capable hard drives found.", new object[0]), new object[0])));
            return;
        }
        NoticeBoard.Remove("SmartHddCountMessage");
    }

    /// <summary>
    /// Three independent checks, each keyed by the record name plus a suffix, add a notice or
    /// remove it. Performance and health alert below their thresholds and temperature above it. The
    /// temperature is compared as stored and converted to the CurrentTempScale unit (Celsius by
    /// default) only for the message text.
    /// </summary>
    private static void CheckAlerts(DriveSnapshot record)
    {
        if (AlertSettings.IsEnabled("HddMOnPerfAlert") && record.Performance < AlertSettings.GetThreshold("HddMOnPerfAlert"))
        {
            string message = string.Format(Localizer.GetString(1716, "Hard Drive {0} performance is critical: {1} %!", new object[0]), record.Name, (int)record.Performance);
            NoticeBoard.Add(new ActionNotice(record.GetName() + "PerfAlert", NoticeSeverity.Critical, Localizer.GetString(1715, "Performance Alert", new object[0]), message, Localizer.GetString(1717, "Go to hard drive", new object[0]), new AlertAction(ShowDrive), new object[] { record.GetName() }));
        }
        else
        {
            NoticeBoard.Remove(record.GetName() + "PerfAlert");
        }
        if (AlertSettings.IsEnabled("HddMOnTempAlert") && record.Temperature > AlertSettings.GetThreshold("HddMOnTempAlert"))
        {
            TemperatureScale unit = (TemperatureScale)AppSettings.GetValue("CurrentTempScale", (int)TemperatureScale.Celsius);
            string temperature = TemperatureConverter.ConvertFromCelsius(unit, record.Temperature) + " " + TemperatureConverter.GetUnitSymbol(unit);
            string message = string.Format(Localizer.GetString(1719, "Hard Drive {0} temperature is critical: {1}!", new object[0]), record.Name, temperature);
            NoticeBoard.Add(new ActionNotice(record.GetName() + "TempAlert", NoticeSeverity.Critical, Localizer.GetString(1718, "Temperature Alert", new object[0]), message, Localizer.GetString(1717, "Go to hard drive", new object[0]), new AlertAction(ShowDrive), new object[] { record.GetName() }));
        }
        else
        {
            NoticeBoard.Remove(record.GetName() + "TempAlert");
        }
        if (AlertSettings.IsEnabled("HddMOnHealthAlert") && record.Health < AlertSettings.GetThreshold("HddMOnHealthAlert"))
        {
            string message = string.Format(Localizer.GetString(1721, "Hard Drive {0} health is critical: {1} %!", new object[0]), record.Name, (int)record.Health);
            NoticeBoard.Add(new ActionNotice(record.GetName() + "HealthAlert", NoticeSeverity.Critical, Localizer.GetString(1720, "Health Alert", new object[0]), message, Localizer.GetString(1717, "Go to hard drive", new object[0]), new AlertAction(ShowDrive), new object[] { record.GetName() }));
            return;
        }
        NoticeBoard.Remove(record.GetName() + "HealthAlert");
    }

    /// <summary>
    /// args[0] is the record name placed in the notice's argument array by CheckAlerts.
    /// </summary>
    private static void ShowDrive(object[] args)
    {
        string driveId = (string)args[0];
        MainForm.SelectNodeByName(driveId);
    }

    /// <summary>
    /// Rebuilds the record's drive list from its letters, matching each letter against the first
    /// character of a drive's DriveLetter.
    /// </summary>
    private static void UpdateFreeSpaceAlerts(DriveSnapshot record)
    {
        DiskDrive[] allDrives = DiskDriveRegistry.GetInstance().GetDrives();
        // The list is cleared first so that letters no longer on the record drop their drives.
        record.GetDrives().Clear();
        char[] letters = record.Letters;
        for (int i = 0; i < letters.Length; i++)
        {
            char letter = letters[i];
            for (int j = 0; j < allDrives.Length; j++)
            {
                DiskDrive drive = allDrives[j];
                if (drive.DriveLetter[0] == letter)
                {
                    record.GetDrives().Add(drive);
                }
            }
        }
        // This loop covers every registry drive, not just the record's own. The alert is off
        // unless enabled, and the threshold is 5 when unset.
        for (int i = 0; i < allDrives.Length; i++)
        {
            DiskDrive drive = allDrives[i];
            if (AlertSettings.IsEnabled("HddMOnFreeSpaceAlert", false) && drive.GetFreeSpacePercent() < AlertSettings.GetThreshold("HddMOnFreeSpaceAlert", 5))
            {
                NoticeBoard.Add(new ActionNotice(drive.DriveLetter + "FreeSpaceAlert", NoticeSeverity.Critical, Localizer.GetString(1722, "Free Space Alert", new object[0]), string.Format(Localizer.GetString(1723, "Logical Drive {0} free space is critical: {1} GB!", new object[0]), drive.DriveLetter, drive.FreeSpaceGB), Localizer.GetString(1724, "Go to Disk Cleaner", new object[0]), new MethodInvoker(ShowDiskCleaner)));
            }
            else
            {
                NoticeBoard.Remove(drive.DriveLetter + "FreeSpaceAlert");
            }
        }
    }

    private static void ShowDiskCleaner()
    {
        MainForm.NotifyNodesOfType(typeof(DiskCleanerPage), true, new string[0]);
    }

    private void RaiseUpdated()
    {
        if (this.updated != null)
        {
            this.updated(this, EventArgs.Empty);
        }
    }

    /// <summary>
    /// A linear search comparing strings ordinally; the first match wins. The caller passes the
    /// trimmed serial, and stored serials are trimmed too.
    /// </summary>
    private DriveSnapshot FindRecord(string serialNumber)
    {
        foreach (DriveSnapshot record in this.records)
        {
            if (serialNumber == record.SerialNumber)
            {
                return record;
            }
        }
        return null;
    }

    public bool IsEnabled()
    {
        return true;
    }

    bool ITask.IsEnabled()
    {
        return this.IsEnabled();
    }

    public bool RunsInBackground()
    {
        return true;
    }

    bool ITask.RunsInBackground()
    {
        return this.RunsInBackground();
    }

    /// <summary>
    /// On a temperature-scale change, the current record's temperature notice is removed first. The
    /// re-check below then re-adds it with the new unit if the drive is still over the limit. Other
    /// records' temperature notices are only re-checked.
    /// </summary>
    public void ProcessSmartEvent(DriveDataSnapshot e)
    {
        if (this.currentRecord == null)
        {
            return;
        }
        if (e.Kind == EventKind.TempScaleChanged)
        {
            NoticeBoard.Remove(this.currentRecord.GetName() + "TempAlert");
        }
        foreach (DriveSnapshot record in this.records)
        {
            CheckAlerts(record);
        }
    }
}
