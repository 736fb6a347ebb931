/*
 * Measures the space taken by listed junk folders and files, adds it to each drive by the path's
 * first character, and shows or clears a clutter alert against a megabyte threshold. Execute runs
 * the check only when the alert setting is on. Each run resets every drive's junk size before
 * adding new amounts, then publishes a message once the check completes.
 */
using System;
using System.IO;
using System.Windows.Forms;
using HDDObserver.Implementation.CS;

public class JunkFilesCleanupTask : MaintenanceTask
{
	public override string TaskName()
	{
		return "JunkFilesTask";
	}

	public override double GetPeriod()
	{
		return 600.0;
	}

	public override void Execute()
	{
		if (ConfigStore.GetBool("HddMOnJunkFilesAlert"))
		{
			JunkFilesCleanupTask.CheckJunkFiles();
		}
	}

	private static void CheckJunkFiles()
	{
		try
		{
			long total = 0L;
			DiskDrive[] drives = DiskDriveManager.GetInstance().GetDrives();
			for (int i = 0; i < drives.Length; i++)
			{
				DiskDrive drive = drives[i];
				// Zeroing first keeps each run's per-drive totals from piling onto the previous
				// run's.
				drive.SetJunkSize(0L);
			}
			string[] folders = JunkPaths.GetDirectories();
			for (int j = 0; j < folders.Length; j += 2)
			{
				long folderSize = JunkFilesCleanupTask.GetDirectorySize(new DirectoryInfo(folders[j]));
				total += folderSize;
				// The first character of a rooted path is its drive letter, which selects the
				// drive to credit.
				DiskDrive folderDrive = DiskDriveManager.GetInstance().GetDrive(folders[j][0]);
				folderDrive.SetJunkSize(folderDrive.GetJunkSize() + folderSize);
			}
			string[] files = JunkPaths.GetFiles();
			for (int k = 0; k < files.Length; k += 2)
			{
				if (File.Exists(files[k]))
				{
					FileInfo fileInfo = new FileInfo(files[k]);
					total += fileInfo.Length;
					DiskDrive fileDrive = DiskDriveManager.GetInstance().GetDrive(files[k][0]);
					fileDrive.SetJunkSize(fileDrive.GetJunkSize() + fileInfo.Length);
					System.Threading.Thread.Sleep(0);
				}
			}
			// Integer division truncates to whole megabytes, so 1,572,864 bytes gives 1.
			total /= 1048576L;
			// The megabyte threshold is kept beside the setting that switches the task on.
			if (total >= ConfigStore.GetLong("HddMOnJunkFilesAlertThreshold"))
			{
				AlertManager.Show(new Alert("LastDiskCleaningClutter", AlertLevel.Warning, Localizer.Translate(1704, "Drives Cleaning"), string.Format(Localizer.Translate(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner."), total), Localizer.Translate(1706, "Start 'Disk Cleaner'"), new MethodInvoker(JunkFilesCleanupTask.OpenDiskCleaner)));
			}
			else
			{
				AlertManager.Remove("LastDiskCleaningClutter");
			}
			// Skipped if anything above throws, since the catch only logs.
			MessageBus.GetInstance().Publish(new ClutterRequest(CleanupAction.JunkFilesChecked));
		}
		catch (Exception ex)
		{
			ErrorLogger.LogException(ex);
		}
	}

	/// <summary>
	/// Adds up file lengths recursively through all subdirectories, and a missing directory counts
	/// as 0.
	/// </summary>
	public static long GetDirectorySize(DirectoryInfo directory)
	{
		long size;
		long result;
		try
		{
			if (!directory.Exists)
			{
				result = 0L;
			}
			else
			{
				size = 0L;
				FileInfo[] files = directory.GetFiles();
				for (int i = 0; i < files.Length; i++)
				{
					FileInfo file = files[i];
					size += file.Length;
					// Sleep(0) gives up the rest of the time slice so a long scan yields to other
					// ready threads.
					System.Threading.Thread.Sleep(0);
				}
				DirectoryInfo[] directories = directory.GetDirectories();
				for (int j = 0; j < directories.Length; j++)
				{
					DirectoryInfo subDirectory = directories[j];
					size += JunkFilesCleanupTask.GetDirectorySize(subDirectory);
				}
				result = size;
			}
		}
		catch (Exception ex)
		{
			// Each subdirectory call catches its own failure, so only that subtree counts as 0 and
			// its siblings' sizes are kept.
			ErrorLogger.LogException(ex);
			result = 0L;
		}
		return result;
	}

	private static void OpenDiskCleaner()
	{
		WindowLauncher.Open(typeof(DiskCleanerForm), true, new string[0]);
	}

	public override bool IsEnabled()
	{
		return true;
	}

	public override bool CanRun()
	{
		return true;
	}
}
