/// <summary>
/// Once a day (86400 s), deletes the log file if it exceeds 5242880 bytes. It runs at startup and
/// on the thread pool, and holds the ErrorLogger type lock so that the check and delete stay
/// together.
/// </summary>
class LogDeleterTask : ITask
{
    public string GetName()
    {
        return "Log Deleter";
    }

    public double GetInterval()
    {
        return 86400;
    }

    public void Execute()
    {
        lock (typeof(ErrorLogger))
        {
            if (!System.IO.File.Exists(LogPaths.GetLogFilePath()))
            {
                return;
            }
            if (new System.IO.FileInfo(LogPaths.GetLogFilePath()).Length > 5242880L)
            {
                System.IO.File.Delete(LogPaths.GetLogFilePath());
            }
        }
    }

    public bool IsEnabled()
    {
        return true;
    }

    public bool RunsInBackground()
    {
        return true;
    }
}
