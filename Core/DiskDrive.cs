/*
 * Wraps one DriveInfo and reads the drive's letter, label, format and sizes from it on each
 * property access, so these follow the drive rather than a snapshot. Fragmentation, the analysis
 * flags and the junk size are plain stored values that change only when something sets them.
 */
using System;
using System.IO;

namespace HDDObserver.Implementation.CS
{
    /// <summary>
    /// A fixed logical drive of this machine: its mount point, file system and sizes, read afresh
    /// from DriveInfo, and the fragmentation, analysis state and junk size that the tasks set.
    /// </summary>
    public class DiskDrive
    {
        private readonly DriveInfo info;
        private long junkSize;

        public DiskDrive(DriveInfo info)
        {
            this.info = info;
        }

        public string DriveLetter
        {
            get { return info.Name; }
        }

        public string Name
        {
            get { return info.VolumeLabel; }
        }

        public string FileSystem
        {
            get { return info.DriveFormat; }
        }

        public double TotalGB
        {
            get { return ToGB(info.TotalSize); }
        }

        public double FreeSpaceGB
        {
            get { return ToGB(info.TotalFreeSpace); }
        }

        public int UsedSpacePercent
        {
            get { return 100 - GetFreeSpacePercent(); }
        }

        public int FragmentationPercent { get; set; }

        public bool IsAnalyzing { get; set; }

        public int AnalyzingPercent { get; set; }

        public bool IsAnalyzed { get; set; }

        public int GetFreeSpacePercent()
        {
            long total = info.TotalSize;
            // The percentage is truncated, not rounded: 40 GB free of 120 GB gives 4000 / 120 =
            // 33, so UsedSpacePercent reads 67. A total size of zero returns 0 instead of dividing
            // by zero, and used space then reads 100.
            return total == 0 ? 0 : (int)(info.TotalFreeSpace * 100 / total);
        }

        public long GetJunkSize()
        {
            return junkSize;
        }

        public void SetJunkSize(long size)
        {
            junkSize = size;
        }

        private static double ToGB(long bytes)
        {
            return Math.Round(bytes / 1073741824.0, 1);
        }
    }
}
