/*
 * Runs the server-facing checks against a server started on a free local port, and in a separate
 * class the log deleter task. Each ServerChecksTests instance stores the server address in
 * AppSettings, serves a data file each test rewrites, and adds a NoticeRecorder to the NoticeBoard
 * so shown notices can be counted. Dispose stops the server and deletes both temporary files.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Windows.Forms;
using Xunit;

/// <summary>
/// The checks that talk to the program's servers, against the stand-in server on a free local port.
/// </summary>
public class ServerChecksTests : IDisposable
{
    private readonly string data = Path.GetTempFileName();
    private readonly string posts = Path.GetTempFileName();
    private readonly StandInServer server;
    private readonly NoticeRecorder recorder = new NoticeRecorder();

    public ServerChecksTests()
    {
        // Binding to port 0 lets the system pick a free port; the listener is stopped so the
        // server can bind it.
        TcpListener probe = new TcpListener(IPAddress.Loopback, 0);
        probe.Start();
        int port = ((IPEndPoint)probe.LocalEndpoint).Port;
        probe.Stop();
        string address = string.Format("http://localhost:{0}/", port);
        AppSettings.SetValue("ServerAddress", address);
        server = new StandInServer(address, data, posts);
        server.Start();
        NoticeBoard.AddDispatcher(recorder);
    }

    public void Dispose()
    {
        server.Stop();
        File.Delete(data);
        File.Delete(posts);
    }

    [Theory]
    [InlineData("99.0.0.0", true)]
    [InlineData(null, false)]
    public void VersionCheckTellsOfNewerVersionOnly(string served, bool notice)
    {
        // With null the file serves the program's own version, which must not raise a notice.
        File.WriteAllText(data, "version " + (served ?? AppInfo.Version) + "\n");
        // The board keeps notices between cases, so a notice from the other case is cleared first.
        NoticeBoard.Remove("NewVersion");
        VersionChecker.Check();
        Assert.Equal(notice, Array.Exists(NoticeBoard.GetNotices(), n => n.Key == "NewVersion"));
    }

    [Fact]
    public void NewsItemIsShownOnce()
    {
        File.WriteAllText(data, "version 1.0\nnews 7|Seven|The seventh item.\n");
        NewsFeed.Check();
        // The second check reads the same news item, yet the recorder must see it shown only once.
        NewsFeed.Check();
        Assert.Equal(1, recorder.Shown.FindAll(n => n.Key == "News7").Count);
        Assert.Equal("The seventh item.", recorder.Shown.Find(n => n.Key == "News7").Text);
    }

    [Fact]
    public void RefusedRegistrationKeepsTheDialogOpen()
    {
        // The test fills nameBox and keyBox, clicks registerButton and expects the dialog to stay
        // without an OK result and the answer label to contain "refused".
        using (cs dialog = new cs())
        {
            dialog.Show();
            dialog.Controls["nameBox"].Text = "Some User";
            dialog.Controls["keyBox"].Text = "ABCD-EFGH-IJKL";
            ((Button)dialog.Controls["registerButton"]).PerformClick();
            Assert.NotEqual(DialogResult.OK, dialog.DialogResult);
            Assert.Contains("refused", dialog.Controls["answerLabel"].Text);
            Assert.False(AppInfo.f());
        }
    }

    /// <summary>
    /// Records every notice passed to Show and ignores removals, so counts include notices removed
    /// later.
    /// </summary>
    private sealed class NoticeRecorder : INoticeDispatcher
    {
        public readonly List<ActionNotice> Shown = new List<ActionNotice>();

        public void Show(ActionNotice notice)
        {
            Shown.Add(notice);
        }

        public void Remove(string key)
        {
        }
    }
}

public class LogDeleterTaskTests
{
    /// <summary>
    /// Six MB is above the five in the test's name and must be deleted; 1 KB must be kept.
    /// </summary>
    [Theory]
    [InlineData(6 * 1024 * 1024, false)]
    [InlineData(1024, true)]
    public void DeletesTheLogPastFiveMegabytes(int size, bool kept)
    {
        Directory.CreateDirectory(LogPaths.DataFolder);
        File.WriteAllBytes(LogPaths.GetLogFilePath(), new byte[size]);
        // The task type is found by name through reflection in the assembly that holds cs.
        ITask task = (ITask)Activator.CreateInstance(typeof(cs).Assembly.GetType("LogDeleterTask"));
        task.Execute();
        Assert.Equal(kept, File.Exists(LogPaths.GetLogFilePath()));
    }
}
