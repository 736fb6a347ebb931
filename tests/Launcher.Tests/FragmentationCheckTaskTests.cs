using System;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using HDDObserver.Implementation.CS;
using HDDObserver.Implementation.DF;
using Xunit;

/// <summary>
/// FragmentationCheckTask's handling of an analysis that has ended, on this machine's first fixed
/// drive with its fragmentation set, against the fragmentation alert's threshold of 20 %.
/// </summary>
public class FragmentationCheckTaskTests
{
    [Theory]
    [InlineData(21, true)]
    [InlineData(20, false)]
    public void AlertComesAboveTheThresholdAndOpensTheDefragmenterShowingTheDrive(int fragmentation, bool alert)
    {
        AlertSettings.SetEnabled("HddMOnFragmentationAlert", true);
        AlertSettings.SetThreshold("HddMOnFragmentationAlert", 20);
        DiskDrive drive = DiskDriveRegistry.GetInstance().GetDrives()[0];
        EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
        // The window and its pages are built before the analysis ends, as in the program.
        using (MainForm form = new MainForm(new DriveSnapshot[0]))
        {
            drive.FragmentationPercent = fragmentation;
            typeof(FragmentationCheckTask).GetMethod("OnAnalysisFinished", BindingFlags.NonPublic | BindingFlags.Instance)
                .Invoke(new FragmentationCheckTask(), new object[] { null, new DiskEventArgs(new DefragJob(drive.DriveLetter, JobPriority.Normal, 0.1, 50)) });
            ActionNotice notice = Array.Find(NoticeBoard.GetNotices(), n => n.Key == drive.DriveLetter + "FragmentationAlert");
            Assert.Equal(alert, notice != null);
            if (!alert)
                return;

            notice.Invoke();
            Panel main = (Panel)typeof(MainForm).GetField("mainPanel", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Control page = ((NavigationGroup)main.Controls[0]).GetPages()[0];
            Assert.IsType<DefragPage>(page);
            Assert.Contains(page.Controls.OfType<DiskDriveControl>().First().Controls.Cast<Control>(), c => c.Text == "21 %");
        }
    }
}
