using System;
using System.Collections.Generic;
using System.IO;
using HDDObserver.Implementation;
using HDDObserver.Implementation.CS;

/// <summary>
/// The program's drives: a() connects to the service, b() (GetInstance()) is the one list, whose
/// physical drives the service reads (count a(), S.M.A.R.T. on? a(i), reader b(i)) and whose
/// logical drives c() are this machine's fixed drives, found by their first letter with a(char).
/// </summary>
public static class DiskDriveRegistry
{
    private static readonly object Lock = new object();
    private static Drives instance;

    public static void a()
    {
        ServiceProxy.Connect();
    }

    public static Drives b()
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

    public static Drives GetInstance()
    {
        return b();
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

        public int a()
        {
            return ServiceProxy.Service.GetDriveCount();
        }

        public bool a(int drive)
        {
            return b(drive).IsSmart;
        }

        public SmartReader b(int drive)
        {
            return ServiceProxy.Service.GetReader(drive);
        }

        public DiskDrive[] c()
        {
            return drives;
        }

        /// <summary>The drive whose mount point starts with letter, in either case; null if none.</summary>
        public DiskDrive a(char letter)
        {
            foreach (DiskDrive drive in drives)
            {
                if (char.ToUpperInvariant(drive.m()[0]) == char.ToUpperInvariant(letter))
                {
                    return drive;
                }
            }
            return null;
        }

        public DiskDrive[] GetDrives()
        {
            return c();
        }

        public DiskDrive GetDrive(char letter)
        {
            return a(letter);
        }
    }
}
