/*
 * When the news-and-version alert setting is on, checks news and newer versions, then sends
 * statistics if they may be sent. It runs on the thread pool.
 */
using System;

class NewsCheckTask : ITask
{
    public string GetName()
    {
        return "NewsCheck";
    }

    public double GetInterval()
    {
        // The threshold counts hours, so the default of 3 gives 10800 s.
        return 3600 * AlertSettings.GetThreshold("NewsAndNewVersionCheck", 3);
    }

    public void Execute()
    {
        if (!AlertSettings.IsEnabled("NewsAndNewVersionCheck"))
        {
            return;
        }
        NewsFeed.Check();
        VersionChecker.Check();
        if (!AppInfo.CanSendStatistics())
        {
            return;
        }
        StatsCollector collector = new StatsCollector("http://stats.example/collector", "HDD Observer", AppInfo.Version);
        collector.Send();
    }

    public bool IsEnabled()
    {
        // Returning false skips the startup run, but the cycles still run it.
        return false;
    }

    public bool RunsInBackground()
    {
        return true;
    }
}
