using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.Win32;
using HDDObserver.Implementation.CS;

/// <summary>
/// Where the junk lies that the Disk Cleaner removes, for JunkFilesTask to measure: pairs of a
/// path and its label, flattened (even index the path, odd index the label). The folders are
/// those TempFileCleaner reads (the system, user and local temporary folders, the Internet cache,
/// cookies, recent items, the WMI logs and minidumps) and each drive's temp folder and recycle
/// bin; the file is the memory dump. A path this machine does not set is left out, and each path
/// is listed once.
/// </summary>
public static class FolderPaths
{
    private const string ShellFolders = @"HKEY_CURRENT_USER\Software\Microsoft\Windows\CurrentVersion\Explorer\Shell Folders";

    public static string[] GetJunkFolders()
    {
        List<string> list = new List<string>();
        string systemRoot = Environment.GetEnvironmentVariable("SystemRoot");
        FolderPaths.Add(list, FolderPaths.Combine(systemRoot, "temp"), Localizer.GetString(2194, "System Temp"));
        FolderPaths.Add(list, FolderPaths.Combine(systemRoot, @"system32\wbem\logs"), "Wbem Log");
        FolderPaths.Add(list, FolderPaths.Combine(systemRoot, "Minidump"), Localizer.GetString(2201, "Memory Mini Dump"));
        FolderPaths.Add(list, Environment.GetEnvironmentVariable("TEMP"), Localizer.GetString(2196, "Temp"));
        FolderPaths.Add(list, Path.GetTempPath(), Localizer.GetString(2196, "Temp"));
        FolderPaths.Add(list, FolderPaths.Combine(FolderPaths.ShellFolder("Local AppData"), "Temp"), Localizer.GetString(2199, "Local Temp"));
        FolderPaths.Add(list, FolderPaths.ShellFolder("Cache"), "User Temp");
        FolderPaths.Add(list, Registry.GetValue(@"HKEY_LOCAL_MACHINE\SOFTWARE\Microsoft\Windows\CurrentVersion\Internet Settings\Cache\Paths", "Directory", null) as string, Localizer.GetString(1115, "Internet Explorer"));
        FolderPaths.Add(list, FolderPaths.ShellFolder("Cookies"), Localizer.GetString(2197, "Cookie"));
        FolderPaths.Add(list, FolderPaths.ShellFolder("Recent"), Localizer.GetString(2198, "Recent"));
        foreach (DiskDrive drive in DiskDriveRegistry.GetInstance().GetDrives())
        {
            FolderPaths.Add(list, Path.Combine(drive.DriveLetter, "temp"), Localizer.GetString(2195, "Root Temp"));
            FolderPaths.Add(list, Path.Combine(drive.DriveLetter, "$Recycle.Bin"), "Recycle Bin");
            FolderPaths.Add(list, Path.Combine(drive.DriveLetter, "RECYCLER"), "Recycle Bin");
        }
        return list.ToArray();
    }

    public static string[] GetJunkFiles()
    {
        List<string> list = new List<string>();
        FolderPaths.Add(list, FolderPaths.Combine(Environment.GetEnvironmentVariable("SystemRoot"), "MEMORY.DMP"), Localizer.GetString(2200, "Memory Dump"));
        return list.ToArray();
    }

    private static string ShellFolder(string name)
    {
        return Registry.GetValue(FolderPaths.ShellFolders, name, null) as string;
    }

    private static string Combine(string folder, string name)
    {
        return string.IsNullOrEmpty(folder) ? null : Path.Combine(folder, name);
    }

    /// <summary>
    /// Adds the pair unless the path is blank or already listed (trailing separators and case
    /// aside).
    /// </summary>
    private static void Add(List<string> list, string path, string label)
    {
        if (string.IsNullOrEmpty(path) || path.Trim().Length == 0)
        {
            return;
        }
        for (int i = 0; i < list.Count; i += 2)
        {
            if (string.Equals(list[i].TrimEnd('\\', '/'), path.TrimEnd('\\', '/'), StringComparison.OrdinalIgnoreCase))
            {
                return;
            }
        }
        list.Add(path);
        list.Add(label);
    }
}
