/*
 * Adds up the bytes in the recycle-bin folders and the listed files, credits each drive with its
 * share, and sets or removes the "LastDiskCleaningClutter" alert by comparing the whole-megabyte
 * total with the stored threshold. Execute does nothing unless the junk-files alert setting is on.
 * Each run resets every drive's clutter before counting, then asks the UI to refresh its alerts.
 * The alert's action opens the Disk Cleaner window.
 */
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
				foreach (DiskDrive drive in DiskDriveHelper.GetDrives())
				{
					// Without this reset the per-drive sums below would keep growing from one run
					// to the next.
					drive.SetLastClutterSize(0L);
				}

				long totalClutter = 0L;
				string[] recycleBinFolders = FileLocator.GetRecycleBinFolders();

				int i = 0;
				while (i < recycleBinFolders.Length)
				{
					long folderSize = JunkFilesTask.MeasureDirectory(new DirectoryInfo(recycleBinFolders[i]));
					totalClutter += folderSize;
					// The drive is found by the path's first character. A path with no matching
					// drive still counts toward the total but is credited to no drive.
					DiskDrive folderDrive = DiskDriveHelper.GetDriveInfoForLogicalDrive(recycleBinFolders[i][0]);
					if (folderDrive != null)
					{
						folderDrive.SetLastClutterSize(folderDrive.GetLastClutterSize() + folderSize);
					}
					// The locator gives pairs of a path and its label: the paths stand at even
					// indices.
					i += 2;
				}

				string[] unknownFilesPaths = FileLocator.GetUnknownFilesPaths();

				i = 0;
				while (i < unknownFilesPaths.Length)
				{
					if (File.Exists(unknownFilesPaths[i]))
					{
						FileInfo fileInfo = new FileInfo(unknownFilesPaths[i]);
						totalClutter += fileInfo.Length;
						DiskDrive fileDrive = DiskDriveHelper.GetDriveInfoForLogicalDrive(unknownFilesPaths[i][0]);
						if (fileDrive != null)
						{
							fileDrive.SetLastClutterSize(fileDrive.GetLastClutterSize() + fileInfo.Length);
						}
						Thread.Sleep(0);
					}
					// Like the recycle-bin loop, this steps over each path's label.
					i += 2;
				}

				// Integer division truncates, so 1,572,864 bytes (1.5 MB) becomes 1 and the
				// threshold is compared in whole megabytes.
				totalClutter /= 1048576L;
				// The megabyte threshold is kept beside the on/off flag that Execute reads.
				if (totalClutter >= AppSettings.GetLong("HddMOnJunkFilesAlertThreshold"))
				{
					SetAlert(totalClutter);
				}
				else
				{
					AlertManager.Remove("LastDiskCleaningClutter");
				}

				ServiceHub.GetInstance().Send(new UiRequest(RequestKind.RefreshAlerts));
			}
			catch (Exception exception)
			{
				// A failure here leaves the alert as it was and skips the UI refresh.
				ErrorLogger.Error(exception);
			}
		}

		/// <summary>
		/// Recurses through subfolders. A missing folder, or one that throws, counts as 0 for
		/// itself and everything below it; the error is logged, and its sibling folders still add
		/// their sizes.
		/// </summary>
		public static long MeasureDirectory(DirectoryInfo directory)
		{
			long result;
			try
			{
				if (!directory.Exists)
				{
					result = 0L;
				}
				else
				{
					long size = 0L;
					FileInfo[] files = directory.GetFiles();
					for (int i = 0; i < files.Length; i++)
					{
						FileInfo fileInfo = files[i];
						size += fileInfo.Length;
						Thread.Sleep(0);
					}
					DirectoryInfo[] directories = directory.GetDirectories();
					for (int i = 0; i < directories.Length; i++)
					{
						DirectoryInfo subDirectory = directories[i];
						size += JunkFilesTask.MeasureDirectory(subDirectory);
					}
					result = size;
				}
			}
			catch (Exception exception)
			{
				ErrorLogger.Error(exception);
				result = 0L;
			}
			return result;
		}

		private static void SetAlert(long junk)
		{
			// The same id is used in the removal above, so a later run under the threshold clears
			// this alert.
			AlertManager.Set(new Alert("LastDiskCleaningClutter", AlertSeverity.Alert, Localizer.GetString(1704, "Drives Cleaning", new object[0]), string.Format(Localizer.GetString(1705, "There is at least {0} MB of clutter on your system. A drive clean is strongly recommended using Disk Cleaner.", new object[0]), junk), Localizer.GetString(1706, "Start 'Disk Cleaner'", new object[0]), new MethodInvoker(JunkFilesTask.OpenDiskCleaner)));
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
