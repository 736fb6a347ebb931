/*
 * Checks EventBus delivery filtering and how NoticeBoard hands notices to dispatchers. The test
 * dispatcher keeps one "key:text" entry per notice key, replacing it on Show and dropping it on
 * Remove, so its list shows what the board last told it.
 */
using System.Collections.Generic;
using Xunit;

public class EventBusTests
{
    [Fact]
    public void DeliversOnlyTheKindsSubscribed()
    {
        List<DriveDataSnapshot> received = new List<DriveDataSnapshot>();
        // received.Add serves as the handler; only JunkFiles and MonitoringToggled are asked for.
        EventBus.Instance().Subscribe(received.Add, new[] { EventKind.JunkFiles, EventKind.MonitoringToggled });

        // SettingsLoaded is not subscribed, so it must not arrive; the other two must arrive in
        // the order published.
        EventBus.Instance().Publish(EventKind.SettingsLoaded);
        EventBus.Instance().Publish(new DriveDataSnapshot(EventKind.MonitoringToggled, false));
        // Publishing a bare kind still delivers a snapshot whose Kind is that kind.
        EventBus.Instance().Publish(EventKind.JunkFiles);

        Assert.Equal(new[] { EventKind.MonitoringToggled, EventKind.JunkFiles }, received.ConvertAll(d => d.Kind).ToArray());
        Assert.Equal(false, received[0].Value);
    }
}

public class NoticeBoardTests
{
    private class Dispatcher : INoticeDispatcher
    {
        public readonly List<string> Shown = new List<string>();

        public void Show(ActionNotice notice)
        {
            Shown.RemoveAll(s => s.StartsWith(notice.Key + ":"));
            Shown.Add(notice.Key + ":" + notice.Text);
        }

        public void Remove(string key)
        {
            Shown.RemoveAll(s => s.StartsWith(key + ":"));
        }
    }

    [Fact]
    public void DispatcherSeesNoticesBeforeAndAfterItJoins()
    {
        // This notice is added before any dispatcher exists; the same key is added again after the
        // dispatcher joins.
        NoticeBoard.Add(new ActionNotice("NbA", NoticeSeverity.Warning, "A", "first"));
        Dispatcher dispatcher = new Dispatcher();
        NoticeBoard.AddDispatcher(dispatcher);
        NoticeBoard.Add(new ActionNotice("NbA", NoticeSeverity.Warning, "A", "second"));
        NoticeBoard.Add(new ActionNotice("NbB", NoticeSeverity.Critical, "B", "b"));
        NoticeBoard.Remove("NbB");

        Assert.Contains("NbA:second", dispatcher.Shown);
        Assert.DoesNotContain("NbA:first", dispatcher.Shown);
        Assert.DoesNotContain("NbB:b", dispatcher.Shown);
        // Re-adding NbA must leave one notice with that key on the board, not two.
        Assert.Single(System.Array.FindAll(NoticeBoard.GetNotices(), n => n.Key == "NbA"));
    }
}
