using System;
using System.Collections.Generic;
using System.IO;
using HDDObserver.Implementation;
using HDDObserver.Implementation.CS;

/// <summary>
/// The program's drives: Connect() connects to the service, GetInstance() is the one list, whose
/// physical drives the service reads (GetDriveCount(), IsSmart(i), GetReader(i)) and whose
/// logical drives GetDrives() are this machine's fixed drives, found by their first letter with GetDrive(letter).
/// </summary>
public static class DiskDriveRegistry
{
    private static readonly object Lock = new object();
    private static Drives instance;

    public static void Connect()
    {
        ServiceProxy.Connect();
    }

    public static Drives GetInstance()
    {
        lock (Lock)
        {
            if (instance == null)
            {
                instance = new Drives();
            }
            return instance;
        }
    }

    public class Drives
    {
        private readonly DiskDrive[] drives;

        internal Drives()
        {
            List<DiskDrive> list = new List<DiskDrive>();
            foreach (DriveInfo info in DriveInfo.GetDrives())
            {
                if (info.DriveType == DriveType.Fixed && info.IsReady)
                {
                    list.Add(new DiskDrive(info));
                }
            }
            drives = list.ToArray();
        }

        public int GetDriveCount()
        {
            return ServiceProxy.Service.GetDriveCount();
        }

        public bool IsSmart(int drive)
        {
            return GetReader(drive).IsSmart;
        }

        public SmartReader GetReader(int drive)
        {
            return ServiceProxy.Service.GetReader(drive);
        }

        /// <summary>The drive whose mount point starts with letter, in either case; null if none.</summary>
        public DiskDrive GetDrive(char letter)
        {
            foreach (DiskDrive drive in drives)
            {
                if (char.ToUpperInvariant(drive.DriveLetter[0]) == char.ToUpperInvariant(letter))
                {
                    return drive;
                }
            }
            return null;
        }

        public DiskDrive[] GetDrives()
        {
            return drives;
        }
    }
}
