using System;
using System.Collections.Generic;
using System.Windows.Forms;

public enum NoticeSeverity
{
    Info,
    Warning,
    Critical
}

public delegate void AlertAction(object[] args);

/// <summary>
/// Shows the board's notices (the main window's message panel).
/// </summary>
public interface INoticeDispatcher
{
    void Show(ActionNotice notice);

    void Remove(string key);
}

/// <summary>
/// One notice of the board, known by its key: a title, a text and, when it has one, a link whose
/// action Invoke runs.
/// </summary>
public class ActionNotice
{
    public readonly string Key;
    public readonly NoticeSeverity Severity;
    public readonly string Title;
    public readonly string Text;
    public readonly string LinkText;
    public readonly DateTime Time;
    private readonly MethodInvoker action;
    private readonly AlertAction argsAction;
    private readonly object[] args;

    public ActionNotice(string key, NoticeSeverity severity, string title, string text)
        : this(key, severity, title, text, null, (MethodInvoker)null)
    {
    }

    public ActionNotice(string key, NoticeSeverity severity, string title, string text, string linkText, MethodInvoker action)
        : this(key, severity, title, text, linkText, DateTime.Now)
    {
        this.action = action;
    }

    public ActionNotice(string key, NoticeSeverity severity, string title, string text, string linkText, AlertAction action, object[] args)
        : this(key, severity, title, text, linkText, DateTime.Now)
    {
        argsAction = action;
        this.args = args;
    }

    public ActionNotice(string key, NoticeSeverity severity, string title, string text, string linkText, DateTime time)
    {
        Key = key;
        Severity = severity;
        Title = title;
        Text = text;
        LinkText = linkText;
        Time = time;
    }

    public bool HasAction
    {
        get { return action != null || argsAction != null; }
    }

    public void Invoke()
    {
        if (action != null)
            action();
        else if (argsAction != null)
            argsAction(args);
    }
}

/// <summary>
/// The notices the program's checks raise and clear by key. A notice added again under its key
/// replaces the one before; every dispatcher is told of each change (a removal also when the board
/// had no such notice, so a dispatcher's kept ones clear) and, when it joins, of the notices
/// already there.
/// </summary>
public static class NoticeBoard
{
    private static readonly List<ActionNotice> notices = new List<ActionNotice>();
    private static readonly List<INoticeDispatcher> dispatchers = new List<INoticeDispatcher>();

    public static void Add(ActionNotice notice)
    {
        INoticeDispatcher[] targets;
        lock (notices)
        {
            notices.RemoveAll(n => n.Key == notice.Key);
            notices.Add(notice);
            targets = dispatchers.ToArray();
        }
        foreach (INoticeDispatcher dispatcher in targets)
            dispatcher.Show(notice);
    }

    public static void Remove(string key)
    {
        INoticeDispatcher[] targets;
        lock (notices)
        {
            notices.RemoveAll(n => n.Key == key);
            targets = dispatchers.ToArray();
        }
        foreach (INoticeDispatcher dispatcher in targets)
            dispatcher.Remove(key);
    }

    public static ActionNotice[] GetNotices()
    {
        lock (notices)
            return notices.ToArray();
    }

    public static void AddDispatcher(INoticeDispatcher dispatcher)
    {
        ActionNotice[] current;
        lock (notices)
        {
            dispatchers.Add(dispatcher);
            current = notices.ToArray();
        }
        foreach (ActionNotice notice in current)
            dispatcher.Show(notice);
    }
}
