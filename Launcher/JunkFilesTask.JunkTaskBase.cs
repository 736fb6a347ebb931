/*
 * Measures the disk space taken by a set of junk paths and raises a clutter warning when the total
 * reaches a configured number of megabytes. Execute runs only when the HddMOnJunkFilesAlert flag
 * is set. It adds folder sizes from JunkPathSource.b() and file sizes from JunkPathSource.a() to a
 * running total and to the DriveUsage entry chosen by each path's first character.
 * ComputeDirectorySize supplies the recursive folder sizes.
 */
using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using DTweak.Base;
using HDDObserver.Implementation;
using HDDObserver.UI;

public class JunkFilesTask : JunkTaskBase
{
    public override string TaskName()
    {
        return "JunkFilesTask";
    }

    public override double IntervalMinutes()
    {
        // 600 minutes is 10 hours between runs.
        return 600.0;
    }

    public override void Execute()
    {
        if (!AlertSettings.b("HddMOnJunkFilesAlert"))
        {
            return;
        }
        checked
        {
            try
            {
                DriveUsage[] usages = DriveUsage.a();
                // Each entry gets 0 first, so the l()-plus-size sums below start from zero on
                // every run.
                foreach (DriveUsage usage in usages)
                {
                    usage.a(0L);
                }
                long total = 0L;
                string[] folders = JunkPathSource.b();
                int i = 0;
                while (i < folders.Length)
                {
                    long folderSize = JunkFilesTask.ComputeDirectorySize(new DirectoryInfo(folders[i]));
                    total += folderSize;
                    DriveUsage folderUsage = DriveUsage.a(folders[i][0]);
                    folderUsage.a(folderUsage.l() + folderSize);
                    // Only even indexes (0, 2, 4...) are read, and the same step is used for
                    // files.
                    i += 2;
                }
                string[] files = JunkPathSource.a();
                int j = 0;
                while (j < files.Length)
                {
                    if (File.Exists(files[j]))
                    {
                        FileInfo fileInfo = new FileInfo(files[j]);
                        total += fileInfo.Length;
                        DriveUsage fileUsage = DriveUsage.a(files[j][0]);
                        fileUsage.a(fileUsage.l() + fileInfo.Length);
                        Thread.Sleep(0);
                    }
                    j += 2;
                }
                // Integer division truncates bytes to whole megabytes, so 1,572,864 bytes becomes
                // 1. The sums are checked, so an overflow throws into the catch.
                total /= 1048576L;
                // Both branches publish a completed event; an exception skips it and is only
                // logged.
                if (total >= AlertSettings.a("HddMOnJunkFilesAlert"))
                {
                    NotificationCenter.a(new AlertNotification("LastDiskCleaningClutter", AlertSeverity.Warning, Localizer.GetString(1704, "Drives Cleaning", new object[0]), string.Format(Localizer.GetString(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner.", new object[0]), total), Localizer.GetString(1706, "Start 'Disk Cleaner'", new object[0]), () => ComponentRegistry.a(typeof(ClutterAlertHandler), true)));
                    EventHub.a().a(new TaskCompletedEvent(TaskState.Completed));
                    return;
                }
                NotificationCenter.a("LastDiskCleaningClutter");
                EventHub.a().a(new TaskCompletedEvent(TaskState.Completed));
            }
            catch (Exception ex)
            {
                ErrorLogger.b(ex);
            }
        }
    }

    /// <summary>
    /// Returns the byte size of all files in the folder and its subfolders, or 0 when the folder
    /// does not exist.
    /// </summary>
    public static long ComputeDirectorySize(DirectoryInfo directoryInfo)
    {
        long result;
        checked
        {
            long size;
            if (!directoryInfo.Exists)
            {
                result = 0L;
            }
            else
            {
                try
                {
                    size = 0L;
                    FileInfo[] files = directoryInfo.GetFiles();
                    foreach (FileInfo fileInfo in files)
                    {
                        size += fileInfo.Length;
                        Thread.Sleep(0);
                    }
                    DirectoryInfo[] directories = directoryInfo.GetDirectories();
                    foreach (DirectoryInfo subDirectory in directories)
                    {
                        size += JunkFilesTask.ComputeDirectorySize(subDirectory);
                    }
                    result = size;
                }
                catch (Exception ex)
                {
                    // Any failure here, such as denied access, makes this folder's whole result 0,
                    // while the parent keeps summing its other subfolders.
                    ErrorLogger.b(ex);
                    result = 0L;
                }
            }
        }
        return result;
    }

    public override bool IsEnabled()
    {
        return true;
    }

    public override bool IsRecurring()
    {
        return true;
    }
}
