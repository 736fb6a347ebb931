/*
 * Drives one HealthCheckTask through two refreshes and checks the per-drive records, the totals
 * MeasurementTracker derives from them, and the health alert that follows the configured
 * threshold. The static constructor sets the reader, registers the service and connects the
 * registry once, before the fact runs, so the task has drives to read. The alert is then invoked
 * with a MainForm open to show it opens the failing drive's page. Lowering the threshold to zero
 * and publishing AlertRulesChanged must clear every health alert.
 */
using System;
using System.Reflection;
using System.Windows.Forms;
using HDDObserver.Implementation;
using Xunit;

/// <summary>
/// HealthCheckTask reads the two stand-in drives (drive 1 failing) through the service, registered
/// here in the test process: the only one of this test assembly.
/// </summary>
public class HealthCheckTaskTests
{
    static HealthCheckTaskTests()
    {
        ServiceHost.Reader = new SmartReader();
        ServiceHost.RegisterService();
        DiskDriveRegistry.Connect();
    }

    [Fact]
    public void RefreshFillsRecordsAndTotalsAndTheHealthAlertComesGoesAndOpensTheDrivePage()
    {
        // The alert is enabled with threshold 30, so only a drive whose health is below it should
        // get a notice.
        AlertSettings.SetEnabled("HddMOnHealthAlert", true);
        AlertSettings.SetThreshold("HddMOnHealthAlert", 30);
        HealthCheckTask task = new HealthCheckTask();
        task.RefreshHealth();

        DriveSnapshot[] records = task.Records();
        Assert.Equal(new[] { "WD-WCC2E1234567", "Z1D2ABCD" }, Array.ConvertAll(records, r => r.SerialNumber));
        Assert.Equal("ST1000DM003-1CH162", records[1].GetName());
        Assert.Equal(2, MeasurementTracker.DriveCount);
        Assert.Equal(2, MeasurementTracker.SmartDriveCount);
        Assert.Equal(44, MeasurementTracker.MaxTemperature);
        Assert.Equal(0, MeasurementTracker.MinHealth);
        // The cast truncates, so a minimum of 57.9 is expected as 57.
        Assert.Equal((int)Math.Min(records[0].Performance, records[1].Performance), MeasurementTracker.MinPerformance);
        // Drive 1 has health 0, so the average of the two is half of drive 0's health: 90 and 0
        // give 45.
        Assert.Equal((int)records[0].Health / 2, MeasurementTracker.ComputeAverageHealth());
        // The alert key is the drive's name followed by "HealthAlert"; the other drive stays above
        // 30 and must have none.
        ActionNotice alert = Array.Find(NoticeBoard.GetNotices(), n => n.Key == "ST1000DM003-1CH162HealthAlert");
        Assert.NotNull(alert);
        Assert.DoesNotContain(NoticeBoard.GetNotices(), n => n.Key == "WDC WD5000AAKX-00ERMA0HealthAlert");

        // A second run finds each drive's record again by its serial.
        task.RefreshHealth();
        // Arrays are compared element by element, so the second refresh must give back the same
        // records in the same order.
        Assert.Equal(records, task.Records());

        // Resources are set up before any MainForm is built.
        EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
        using (MainForm form = new MainForm(task.Records()))
        {
            alert.Invoke();
            // mainPanel is private and is read by reflection; its first control holds the page the
            // alert navigated to.
            Panel main = (Panel)typeof(MainForm).GetField("mainPanel", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Assert.Same(records[1], ((DriveItemPage)((NavigationGroup)main.Controls[0]).GetPages()[0]).Drive);
        }

        AlertSettings.SetThreshold("HddMOnHealthAlert", 0);
        // Publishing the event makes the new zero threshold apply without another refresh.
        EventBus.Instance().Publish(EventKind.AlertRulesChanged);
        Assert.DoesNotContain(NoticeBoard.GetNotices(), n => n.Key.EndsWith("HealthAlert"));
    }
}
