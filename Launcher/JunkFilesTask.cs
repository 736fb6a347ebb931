/*
 * Measures clutter in a set of junk folders and files, tallying bytes per drive and in total.
 * Execute runs the check only when the junk-files alert is enabled. CheckJunkFiles zeroes each
 * drive's junk size, then adds each folder's recursive size and each existing file's length to the
 * drive named by the path's first character. It compares the total in megabytes with the alert
 * threshold, posting or removing a warning notice whose action opens the disk cleaner page, and
 * then publishes a junk-files snapshot.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using HDDObserver.Implementation.CS;

public class JunkFilesTask : ScheduledTaskBase
{
	public override string GetName()
	{
		return "JunkFilesTask";
	}

	public override double GetInterval()
	{
		return 600.0;
	}

	public override void Execute()
	{
		if (!AlertSettings.IsEnabled("HddMOnJunkFilesAlert"))
		{
			return;
		}
		JunkFilesTask.CheckJunkFiles();
	}

    private static void CheckJunkFiles()
    {
        try
        {
            foreach (DiskDrive drive in DiskDriveRegistry.GetInstance().GetDrives())
            {
                // The loops below only add, so zeroing first keeps sizes from carrying over from
                // the previous run.
                drive.SetJunkSize(0L);
            }
            long total = 0L;
            string[] folders = FolderPaths.GetJunkFolders();
            // Only entries at even indexes are read as paths.
            for (int i = 0; i < folders.Length; i += 2)
            {
                long folderSize = JunkFilesTask.GetDirectorySize(new DirectoryInfo(folders[i]));
                total += folderSize;
                // A path whose drive isn't in the registry still counts toward the total.
                DiskDrive diskDrive = DiskDriveRegistry.GetInstance().GetDrive(folders[i][0]);
                if (diskDrive != null)
                    diskDrive.SetJunkSize(diskDrive.GetJunkSize() + folderSize);
            }
            string[] files = FolderPaths.GetJunkFiles();
            for (int j = 0; j < files.Length; j += 2)
            {
                if (File.Exists(files[j]))
                {
                    FileInfo fileInfo = new FileInfo(files[j]);
                    total += fileInfo.Length;
                    DiskDrive fileDrive = DiskDriveRegistry.GetInstance().GetDrive(files[j][0]);
                    if (fileDrive != null)
                        fileDrive.SetJunkSize(fileDrive.GetJunkSize() + fileInfo.Length);
                    Thread.Sleep(0);
                }
            }
            // Integer division truncates, so 1,572,864 bytes becomes 1 MB.
            total /= 1048576L;
            if (total >= AlertSettings.GetThreshold("HddMOnJunkFilesAlert"))
            {
                NoticeBoard.Add(new ActionNotice("LastDiskCleaningClutter", NoticeSeverity.Warning, Localizer.GetString(1704, "Drives Cleaning", new object[0]), string.Format(Localizer.GetString(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner.", new object[0]), total), Localizer.GetString(1706, "Start 'Disk Cleaner'", new object[0]), new MethodInvoker(JunkFilesTask.OpenDiskCleaner)));
            }
            else
            {
                NoticeBoard.Remove("LastDiskCleaningClutter");
            }
            EventBus.Instance().Publish(new DriveDataSnapshot(EventKind.JunkFiles));
        }
        catch (Exception exception)
        {
            // A failure ends this run without updating the notice or publishing, leaving drive
            // sizes partly tallied.
            ErrorLogger.LogError(exception);
        }
    }

    /// <summary>
    /// A missing directory counts as zero; the thread yields after each file.
    /// </summary>
    public static long GetDirectorySize(DirectoryInfo directory)
    {
        try
        {
            if (!directory.Exists)
            {
                return 0L;
            }
            long size = 0L;
            FileInfo[] files = directory.GetFiles();
            foreach (FileInfo fileInfo in files)
            {
                size += fileInfo.Length;
                Thread.Sleep(0);
            }
            DirectoryInfo[] directories = directory.GetDirectories();
            foreach (DirectoryInfo subDirectory in directories)
            {
                size += JunkFilesTask.GetDirectorySize(subDirectory);
            }
            return size;
        }
        catch (Exception exception)
        {
            // Any exception at this level, such as a failure listing subdirectories, discards the
            // bytes already summed here and reports 0 for this whole subtree.
            ErrorLogger.LogError(exception);
            return 0L;
        }
    }

    private static void OpenDiskCleaner()
    {
        MainForm.NotifyNodesOfType(typeof(DiskCleanerPage), true, new string[0]);
    }

    public override bool IsEnabled()
    {
        return true;
    }

    public override bool RunsInBackground()
    {
        return true;
    }
}
