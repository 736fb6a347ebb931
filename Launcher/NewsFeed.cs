using System;
using System.Collections.Generic;
using System.Net;
using System.Text;

/// <summary>
/// Reads the news feed (one item a line: id|title|text) and shows each item once in the message
/// panel; the ids already shown are kept in the "ShownNews" setting.
/// </summary>
public static class NewsFeed
{
    public static void Check()
    {
        string feed;
        using (WebClient client = new WebClient())
        {
            client.Encoding = Encoding.UTF8;
            feed = client.DownloadString(AppInfo.ServerUrl("news"));
        }
        List<string> shown = new List<string>(AppSettings.GetString("ShownNews", "").Split(new char[] { ',' }, StringSplitOptions.RemoveEmptyEntries));
        foreach (string line in feed.Split('\n'))
        {
            string[] item = line.Trim().Split(new char[] { '|' }, 3);
            if (item.Length < 3 || shown.Contains(item[0]))
                continue;
            NoticeBoard.Add(new ActionNotice("News" + item[0], NoticeSeverity.Info, item[1], item[2]));
            shown.Add(item[0]);
            AppSettings.SetValue("ShownNews", string.Join(",", shown.ToArray()));
        }
    }
}
