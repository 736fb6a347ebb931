using System;
using System.IO;
using System.Threading;
using System.Windows.Forms;
using HDDObserver.Implementation.CS;


	public class JunkFilesTask : TaskBase
	{
		public override string GetTaskName()
		{
			return "JunkFilesTask";
		}


		public override double GetInterval()
		{
			return 600.0;
		}


		public override void Execute()
		{
			if (!AppSettings.GetBool("HddMOnJunkFilesAlert"))
			{
				return;
			}
			CheckForJunkData();
		}

		private static void CheckForJunkData()
		{
			try
			{
				foreach (DiskDrive obj in DiskDriveHelper.GetDrives())
				{
					// Per-drive clutter totals are zeroed first because both loops below add to
					// them, not overwrite them.
					obj.SetLastClutterSize(0L);
				}

				long maxDiskClutter = 0L;
				string[] recycleBinFolders = FileLocator.GetRecycleBinFolders();

				int num = 0;
				while (num < recycleBinFolders.Length)
				{
					long num2 = JunkFilesTask.MeasureDirectory(new DirectoryInfo(recycleBinFolders[num]));
					maxDiskClutter += num2;
					// The drive is looked up by the path's first character, so a path must begin
					// with its drive letter.
					DiskDrive driveInfoForLogicalDrive2 = DiskDriveHelper.GetDriveInfoForLogicalDrive(recycleBinFolders[num][0]);
					if (driveInfoForLogicalDrive2 != null)
					{
						driveInfoForLogicalDrive2.SetLastClutterSize(driveInfoForLogicalDrive2.GetLastClutterSize() + num2);
					}
					// The locator gives pairs of a path and its label: the paths stand at even
					// indices.
					num += 2;
				}

				string[] unknownFilesPaths = FileLocator.GetUnknownFilesPaths();

				num = 0;
				while (num < unknownFilesPaths.Length)
				{
					if (File.Exists(unknownFilesPaths[num]))
					{
						FileInfo fileInfo = new FileInfo(unknownFilesPaths[num]);
						maxDiskClutter += fileInfo.Length;
						DiskDrive driveInfoForLogicalDrive = DiskDriveHelper.GetDriveInfoForLogicalDrive(unknownFilesPaths[num][0]);
						if (driveInfoForLogicalDrive != null)
						{
							driveInfoForLogicalDrive.SetLastClutterSize(driveInfoForLogicalDrive.GetLastClutterSize() + fileInfo.Length);
						}
						Thread.Sleep(0);
					}
					// Like the recycle-bin loop, this steps over each path's label.
					num += 2;
				}

				// Bytes are converted to whole megabytes and rounded down before comparison, so
				// 1,572,864 bytes counts as 1 MB.
				maxDiskClutter /= 1048576L;
				// The megabyte threshold is kept beside the on/off flag that Execute reads.
				if (maxDiskClutter >= AppSettings.GetLong("HddMOnJunkFilesAlertThreshold"))
				{
					SetAlert(maxDiskClutter);
				}
				else
				{
					// Clearing the alert when the total is below the threshold stops a stale
					// warning from lingering.
					AlertManager.Remove("LastDiskCleaningClutter");
				}

				ServiceHub.GetInstance().Send(new UiRequest(RequestKind.RefreshAlerts));
			}
			catch (Exception e_)
			{
				ErrorLogger.Error(e_);
			}
		}

		/// <summary>
		/// Sums file sizes recursively; an unreadable or missing directory contributes 0 and only
		/// its own subtree is lost.
		/// </summary>
		public static long MeasureDirectory(DirectoryInfo di)
		{
			long result;
			try
			{
				if (!di.Exists)
				{
					result = 0L;
				}
				else
				{
					long num = 0L;
					FileInfo[] files = di.GetFiles();
					for (int i = 0; i < files.Length; i++)
					{
						FileInfo fileInfo = files[i];
						num += fileInfo.Length;
						Thread.Sleep(0);
					}
					DirectoryInfo[] directories = di.GetDirectories();
					for (int i = 0; i < directories.Length; i++)
					{
						DirectoryInfo directoryInfo = directories[i];
						num += JunkFilesTask.MeasureDirectory(directoryInfo);
					}
					result = num;
				}
			}
			catch (Exception e_)
			{
				ErrorLogger.Error(e_);
				result = 0L;
			}
			return result;
		}

		private static void SetAlert(long junk)
		{
			AlertManager.Set(new Alert("LastDiskCleaningClutter", AlertSeverity.Alert, Localizator.SG.Get(1704, "Drives Cleaning", new object[0]), string.Format(Localizator.SG.Get(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner.", new object[0]), junk), Localizator.SG.Get(1706, "Start 'Disk Cleaner'", new object[0]), new MethodInvoker(JunkFilesTask.OpenDiskCleaner)));
		}


		private static void OpenDiskCleaner()
		{
			WindowLauncher.OpenView(typeof(DiskCleanerForm), true, new string[0]);
		}


		public override bool IsEnabled()
		{
			return true;
		}


		public override bool IsVisible()
		{
			return true;
		}
	}
