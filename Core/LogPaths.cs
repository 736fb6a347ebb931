using System;
using System.IO;

/// <summary>
/// Where the program keeps its files: s is the application-data folder, p the product title.
/// </summary>
public static class LogPaths
{
    public const string p = "HDD Observer";

    public static readonly string s = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), p);

    public static string GetLogFilePath()
    {
        return Path.Combine(s, "HDDObserver.log");
    }
}
