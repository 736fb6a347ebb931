using System;
using System.Media;
using System.Threading;

/// <summary>
/// Started once the main window has loaded: while a critical notice is on the board and the
/// "Play Sound on Alert" option (AlertSoundTimeout) is on, sounds the alert every timeout seconds.
/// </summary>
public static class AlertSoundMonitor
{
    private const string SoundKey = "AlertSoundTimeout";
    private static Timer timer;

    public static void Start()
    {
        if (timer != null)
            return;
        timer = new Timer(Tick, null, Timeout.Infinite, Timeout.Infinite);
        timer.Change(0, Timeout.Infinite);
    }

    private static void Tick(object state)
    {
        int seconds = Math.Max(1, AlertSettings.GetThreshold(SoundKey, 60));
        try
        {
            if (AlertSettings.IsEnabled(SoundKey) && HasCriticalNotice())
                SystemSounds.Exclamation.Play();
        }
        catch (Exception ex)
        {
            ErrorLogger.LogWarning(ex);
        }
        timer.Change(seconds * 1000, Timeout.Infinite);
    }

    private static bool HasCriticalNotice()
    {
        foreach (ActionNotice notice in NoticeBoard.GetNotices())
        {
            if (notice.Severity == NoticeSeverity.Critical)
                return true;
        }
        return false;
    }
}
