using System;
using System.Threading;
using System.Windows.Forms;
using Xunit;

/// <summary>
/// The activity icon, shown and hidden by the activity monitor's runs on a thread of their own, as
/// the task loop runs them, while the main form's thread reads its messages.
/// </summary>
public class TrayIconManagerTests
{
    [Fact]
    public void ActivityIconHidesWhenItsSettingIsOffWithoutStoppingTheTaskLoop()
    {
        EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
        AppSettings.SetValue("ShowHddsActivity", true.ToString());
        HddActivityMonitor monitor = new HddActivityMonitor();
        TrayIconManager manager = new TrayIconManager(null, monitor, true);
        try
        {
            Assert.True(PollOnLoopThread(monitor));
            Assert.True(manager.notifier.IsVisible());

            AppSettings.SetValue("ShowHddsActivity", false.ToString());
            Assert.True(PollOnLoopThread(monitor));
            Assert.False(manager.notifier.IsVisible());
        }
        finally
        {
            AppSettings.SetValue("ShowHddsActivity", true.ToString());
            manager.notifier.HideIcon();
            manager.mainForm.Dispose();
        }
    }

    private static bool PollOnLoopThread(HddActivityMonitor monitor)
    {
        Thread loop = new Thread(monitor.Poll) { IsBackground = true };
        loop.Start();
        DateTime deadline = DateTime.Now.AddSeconds(10);
        while (loop.IsAlive && DateTime.Now < deadline)
        {
            Application.DoEvents();
            Thread.Sleep(10);
        }
        return !loop.IsAlive;
    }
}
