using System;
using System.Net;

/// <summary>
/// Reads the latest version from the program's server and shows a notice when it is newer than
/// this one (AppInfo.Version).
/// </summary>
public static class VersionChecker
{
    public static void Check()
    {
        string latest;
        using (WebClient client = new WebClient())
            latest = client.DownloadString(AppInfo.ServerUrl("version")).Trim();
        if (new Version(latest) > new Version(AppInfo.Version))
            NoticeBoard.Add(new ActionNotice("NewVersion", NoticeSeverity.Info, "New Version",
                string.Format("{0} {1} is available (this is {2}).", Project.ProductName, latest, AppInfo.Version)));
    }
}
