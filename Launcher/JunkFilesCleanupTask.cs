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
			long num = 0L;
			DiskDrive[] array = DiskDriveManager.GetInstance().GetDrives();
			DiskDrive[] array2 = array;
			for (int i = 0; i < array2.Length; i++)
			{
				DiskDrive diskDrive = array2[i];
				// Per-drive junk sizes are zeroed first so this pass adds to zero rather than to
				// the previous run's totals.
				diskDrive.SetJunkSize(0L);
			}
			string[] array3 = JunkPaths.GetDirectories();
			// Only every second entry is read as a path, stepping by two, so the entry after each
			// one is never used here.
			for (int j = 0; j < array3.Length; j += 2)
			{
				long num2 = JunkFilesCleanupTask.GetDirectorySize(new DirectoryInfo(array3[j]));
				num += num2;
				// The first character of the path picks the drive, so each entry is expected to
				// begin with a drive letter.
				DiskDrive diskDrive2 = DiskDriveManager.GetInstance().GetDrive(array3[j][0]);
				diskDrive2.SetJunkSize(diskDrive2.GetJunkSize() + num2);
			}
			string[] array4 = JunkPaths.GetFiles();
			for (int k = 0; k < array4.Length; k += 2)
			{
				if (File.Exists(array4[k]))
				{
					FileInfo fileInfo = new FileInfo(array4[k]);
					num += fileInfo.Length;
					DiskDrive diskDrive3 = DiskDriveManager.GetInstance().GetDrive(array4[k][0]);
					diskDrive3.SetJunkSize(diskDrive3.GetJunkSize() + fileInfo.Length);
					// Yielding after each file keeps the scan from monopolising the processor.
					System.Threading.Thread.Sleep(0);
				}
			}
			// Bytes become whole megabytes by dividing and truncating, so 5,767,168 bytes gives 5
			// MB before the threshold check.
			num /= 1048576L;
			// The megabyte threshold is kept beside the setting that switches the task on.
			if (num >= ConfigStore.GetLong("HddMOnJunkFilesAlertThreshold"))
			{
				AlertManager.Show(new Alert("LastDiskCleaningClutter", AlertLevel.Warning, Localizer.Translate(1704, "Drives Cleaning"), string.Format(Localizer.Translate(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner."), num), Localizer.Translate(1706, "Start 'Disk Cleaner'"), new MethodInvoker(JunkFilesCleanupTask.OpenDiskCleaner)));
			}
			else
			{
				AlertManager.Remove("LastDiskCleaningClutter");
			}
			MessageBus.GetInstance().Publish(new ClutterRequest(CleanupAction.JunkFilesChecked));
		}
		catch (Exception ex)
		{
			ErrorLogger.LogException(ex);
		}
	}

	public static long GetDirectorySize(DirectoryInfo A_0)
	{
		long num;
		long result;
		try
		{
			if (!A_0.Exists)
			{
				result = 0L;
			}
			else
			{
				num = 0L;
				FileInfo[] files = A_0.GetFiles();
				FileInfo[] array = files;
				for (int i = 0; i < array.Length; i++)
				{
					FileInfo file = array[i];
					num += file.Length;
					System.Threading.Thread.Sleep(0);
				}
				DirectoryInfo[] directories = A_0.GetDirectories();
				DirectoryInfo[] array2 = directories;
				for (int j = 0; j < array2.Length; j++)
				{
					DirectoryInfo A_1 = array2[j];
					num += JunkFilesCleanupTask.GetDirectorySize(A_1);
				}
				result = num;
			}
		}
		catch (Exception ex)
		{
			ErrorLogger.LogException(ex);
			// A folder that throws while being read adds zero, so the total is a lower bound.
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
