using System;
using System.IO;

/// <summary>
/// The start-up trace: one time-stamped line a step in activity.log beside the program's log.
/// </summary>
public static class ActivityLog
{
    public static void Write(string format, params object[] args)
    {
        try
        {
            lock (typeof(ActivityLog))
            {
                Directory.CreateDirectory(LogPaths.DataFolder);
                File.AppendAllText(Path.Combine(LogPaths.DataFolder, "activity.log"), DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff ") + (args.Length == 0 ? format : string.Format(format, args)) + Environment.NewLine);
            }
        }
        catch (IOException)
        {
        }
    }
}
