/*
 * Every 600 seconds, while a setting allows it, sums the sizes of junk directories and files into
 * a total and into each drive's junk figure, found by the path's first character. It then raises
 * or clears a recommendation alert depending on whether that total in MB reaches a threshold
 * setting, and posts a GUI refresh message.
 */
using System;
using System.IO;

using HDDObserver.Implementation.CS;

public class JunkFilesTask : ScheduledTask
{
    public override string Name
    {
        get
        {
            return "JunkFilesTask";
        }
    }

    public override double Interval
    {
        get
        {
            return 600.0;
        }
    }

    public override void Execute()
    {
        if (false == AppSettings.GetBool("HddMOnJunkFilesAlert"))
        {
            return;
        }

        CheckJunkFiles();
    }

    private static void CheckJunkFiles()
    {
        try
        {
            DiskDrive[] drives = DiskDriveRegistry.GetInstance().GetList();
            // Zeroing first makes each pass replace the per-drive figures; otherwise the additions
            // below would pile up across runs.
            foreach (DiskDrive drive in drives)
            {
                drive.SetSpaceOccupiedByJunk(0);
            }

            long totalTemp = 0;

            string[] junkDirs = PathProvider.FindDirs();
            // Only entries at even indexes are measured; odd entries are skipped.
            for (int i = 0; i < junkDirs.Length; i += 2)
            {
                long thisSize = GetDirectorySize(new DirectoryInfo(junkDirs[i]));
                totalTemp += thisSize;

                // The first character of the path selects the drive, so a path must be non-empty.
                // An empty string throws here, and the outer catch ends the whole pass.
                DiskDrive drive = DiskDriveRegistry.GetInstance().GetDrive(junkDirs[i][0]);
                drive.SetSpaceOccupiedByJunk(drive.GetSpaceOccupiedByJunk() + thisSize);
            }

            string[] junkFiles = PathProvider.FindFiles();
            for (int i = 0; i < junkFiles.Length; i += 2)
            {
                // A listed file that is missing is skipped instead of letting FileInfo.Length
                // throw and stop the scan.
                if (false == File.Exists(junkFiles[i]))
                {
                    continue;
                }

                FileInfo fileInfo = new FileInfo(junkFiles[i]);
                totalTemp += fileInfo.Length;

                DiskDrive drive = DiskDriveRegistry.GetInstance().GetDrive(junkFiles[i][0]);
                drive.SetSpaceOccupiedByJunk(drive.GetSpaceOccupiedByJunk() + fileInfo.Length);

                System.Threading.Thread.Sleep(0);
            }
            // Integer division truncates, so 3,145,727 bytes becomes 2 MB and anything under 1 MB
            // becomes 0.
            totalTemp /= (1024 * 1024); //Convert to MB

            // The MB threshold is kept beside the setting that enables the task in Execute.
            if (totalTemp >= AppSettings.GetLong("HddMOnJunkFilesAlertThreshold"))
            {
                // The alert id matches the one removed below, so a later pass under the threshold
                // clears this alert.
                AlertManager.Add(new Alert("LastDiskCleaningClutter", AlertSeverity.Recommendation, Localization.GetText(1704, "Drives Cleaning", new object[0]), string.Format(Localization.GetText(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner.", new object[0]), totalTemp), Localization.GetText(1706, "Start 'Disk Cleaner'", new object[0]), OpenDiskCleaner));
            }
            else
            {
                AlertManager.Remove("LastDiskCleaningClutter");
            }

            MessageBus.GetInstance().Add(new TaskMessage(MessageKind.RefreshGUI_MonitorMaintenance));
        }
        catch (Exception ex)
        {
            ErrorLogger.ReportException(ex);
        }
    }

    /// <summary>
    /// Recursive. An exception anywhere in a directory, including one already partly summed, makes
    /// that directory count as 0, while its parent still adds its other subdirectories.
    /// </summary>
    public static long GetDirectorySize(DirectoryInfo directory)
    {
        long size;

        try
        {
            if (directory.Exists == false)
            {
                return 0;
            }

            size = 0;
            // Add file sizes.
            FileInfo[] files = directory.GetFiles();
            foreach (FileInfo file in files)
            {
                size += file.Length;
                // Sleep(0) yields the rest of the time slice between files so a long scan does not
                // monopolise the CPU.
                System.Threading.Thread.Sleep(0);
            }
            // Add subdirectory sizes.
            DirectoryInfo[] directories = directory.GetDirectories();
            foreach (DirectoryInfo subDirectory in directories)
            {
                size += GetDirectorySize(subDirectory);
            }
        }
        catch (Exception ex)
        {
            ErrorLogger.ReportException(ex);
            size = 0;
        }

        return (size);
    }

    private static void OpenDiskCleaner()
    {
        UiLauncher.ActivateForm(typeof(DiskCleanerTool), true, new string[0]);
    }

    public override bool IsEnabled
    {
        get { return true; }
    }

    public override bool IsSupported
    {
        get { return true; }
    }
}
