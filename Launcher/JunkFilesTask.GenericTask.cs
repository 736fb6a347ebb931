using System;
using System.Threading;
using System.IO;

public class JunkFilesTask : GenericTask
{
    public override string TaskName => "JunkFilesTask";

    public override double RunInterval => 600;

    public override void Execute()
    {
        // Does nothing unless the "HddMOnJunkFilesAlert" flag is set.
        if (!OptimizerRegistry.Get("HddMOnJunkFilesAlert"))
            return;
        CheckJunkFiles();
    }

    private static void CheckJunkFiles()
    {
        try
        {
            var drives = Drive.GetDrives();
            // Each drive's size stamp is reset to 0 first, so the sums below start fresh on every
            // run instead of adding to the last run's totals.
            foreach (var drive in drives)
                drive.AddFileSizeStamp(0);

            long filesSize = 0;

            var paths = UserDirectories.GetPaths();
            // Only entries at even indexes (0, 2, 4…) are read as paths. Each directory's
            // recursive size goes into the overall total and onto the drive named by the path's
            // first character.
            for (var i = 0; i < paths.Length; i += 2)
            {
                var size = GetDirectorySize(new DirectoryInfo(paths[i]));
                filesSize += size;
                var drive = Drive.GetDriveByLetter(paths[i][0]);
                drive.AddFileSizeStamp(drive.FileSizeGraphic + size);
            }

            paths = UserDirectories.Files();
            for (var i = 0; i < paths.Length; i += 2)
            {
                // Missing files are skipped rather than counted.
                if (!File.Exists(paths[i]))
                    continue;

                var info = new FileInfo(paths[i]);
                filesSize += info.Length;
                var drive = Drive.GetDriveByLetter(paths[i][0]);
                drive.AddFileSizeStamp(drive.FileSizeGraphic + info.Length);
                // Sleep(0) gives up the rest of the time slice between files during the scan.
                Thread.Sleep(0);
            }

            // Integer division turns bytes into whole megabytes, truncating: 5,500,000 bytes
            // becomes 5.
            filesSize /= 1024 * 1024;

            // The threshold is compared in megabytes. At or above it the alert is raised;
            // otherwise any earlier alert with the same key is cleared.
            if (filesSize >= OptimizerRegistry.GetDword("HddMOnJunkFilesAlertThreshold"))
                Func1App.AddAlert(new Alert(
                    "LastDiskCleaningClutter",
                    AlertLevel.Warning,
                    Locale.R(1704, "Drives Cleaning"),
                    string.Format(Locale.R(1705,
                        "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner."),
                        filesSize),
                    Locale.R(1706, "Start 'Disk Cleaner'"),
                    StartDiskCleaner));
            else
                Func1App.ClearAlert("LastDiskCleaningClutter");

            // This notification is sent whether or not the alert was raised.
            Func3.Instance().DoNotificationSpecial(new SpecialNotification(RegCode.ClutterFound));
        }
        catch (Exception ex)
        {
            Logger.Log(ex);
        }
    }

    /// <summary>
    /// Returns 0 for a missing directory. An error at this level makes the whole result 0, but each
    /// recursive call catches its own errors, so a failing subdirectory adds only 0.
    /// </summary>
    public static long GetDirectorySize(DirectoryInfo source)
    {
        try
        {
            if (!source.Exists)
                return 0;

            long result = 0;

            var files = source.GetFiles();
            foreach (var info in files)
            {
                result += info.Length;
                Thread.Sleep(0);
            }

            var directories = source.GetDirectories();
            foreach (var info in directories)
                result += GetDirectorySize(info);
            return result;
        }
        catch (Exception ex)
        {
            Logger.Log(ex);
            return 0;
        }
    }

    private static void StartDiskCleaner()
    {
        MainForm.CallDiskCleaner(typeof(TemporaryFilesForm), true);
    }

    public override bool IsEnabled => true;

    public override bool IsEnabledByDefault => true;
}
