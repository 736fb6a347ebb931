using System;
using System.IO;

/// <summary>
/// Where the program keeps its files: DataFolder is its application-data folder.
/// </summary>
public static class LogPaths
{
    public static readonly string DataFolder = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), Project.ProductName);

    public static string GetLogFilePath()
    {
        return Path.Combine(DataFolder, "HDDObserver.log");
    }
}
