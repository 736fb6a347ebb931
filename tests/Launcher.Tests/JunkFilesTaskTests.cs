/*
 * Checks that JunkFilesTask raises a clutter notice once the junk under the TEMP folder reaches
 * the threshold, that the notice opens the disk cleaner page, and that a rerun with an unreachable
 * threshold removes it. Each test instance makes its own uniquely named folder holding one 3 MB
 * file, points TEMP at it, and deletes the folder on Dispose.
 */
using System;
using System.IO;
using System.Reflection;
using System.Windows.Forms;
using Xunit;

/// <summary>
/// JunkFilesTask measures the junk folders, here the temporary folder that TEMP names, against the
/// junk alert's threshold in MB.
/// </summary>
public class JunkFilesTaskTests : IDisposable
{
    /// <summary>
    /// The "N" format gives 32 hex digits without dashes, so each instance gets a folder of its
    /// own.
    /// </summary>
    private readonly string temp = Path.Combine(Path.GetTempPath(), "hddo-" + Guid.NewGuid().ToString("N"));

    public JunkFilesTaskTests()
    {
        Directory.CreateDirectory(Path.Combine(temp, "sub"));
        // SetLength gives 3 * 1048576 = 3145728 bytes, exactly the 3 MB threshold the test sets.
        using (FileStream junk = File.Create(Path.Combine(temp, "sub", "junk.tmp")))
            junk.SetLength(3 * 1048576L);
        Environment.SetEnvironmentVariable("TEMP", temp);
        AlertSettings.SetEnabled("HddMOnJunkFilesAlert", true);
    }

    public void Dispose()
    {
        Directory.Delete(temp, true);
    }

    [Fact]
    public void ClutterNoticeComesAboveTheThresholdOpensTheDiskCleanerAndGoesBelowIt()
    {
        AlertSettings.SetThreshold("HddMOnJunkFilesAlert", 3);
        new JunkFilesTask().Execute();
        ActionNotice notice = Array.Find(NoticeBoard.GetNotices(), n => n.Key == "LastDiskCleaningClutter");
        Assert.NotNull(notice);
        // temp[0] is the drive letter of the folder's path, so the drive holding the junk is
        // queried.
        Assert.True(DiskDriveRegistry.GetInstance().GetDrive(temp[0]).GetJunkSize() >= 3 * 1048576L);

        EmbeddedResources.Initialize(typeof(MainForm).Assembly, "HDDObserver", "HDDObserver");
        using (MainForm form = new MainForm(new DriveSnapshot[0]))
        {
            notice.Invoke();
            Panel main = (Panel)typeof(MainForm).GetField("mainPanel", BindingFlags.NonPublic | BindingFlags.Instance).GetValue(form);
            Assert.IsType<DiskCleanerPage>(((NavigationGroup)main.Controls[0]).GetPages()[0]);
        }

        // No folder reaches int.MaxValue MB, so this run must remove the notice.
        AlertSettings.SetThreshold("HddMOnJunkFilesAlert", int.MaxValue);
        new JunkFilesTask().Execute();
        Assert.DoesNotContain(NoticeBoard.GetNotices(), n => n.Key == "LastDiskCleaningClutter");
    }
}
