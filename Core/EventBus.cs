using System.Collections.Generic;

/// <summary>
/// What a published message is about. One kind for each thing that changes; publishers and
/// subscribers name the same kind.
/// </summary>
public enum EventKind
{
    SmartUpdated,
    DrivesChanged,
    ActivityUpdated,
    TempScaleChanged,
    AlertRulesChanged,
    SettingsChanged,
    SettingsLoaded,
    ApplicationClosing,
    ExitRequested,
    MonitoringToggled,
    IconVisibilityChanged,
    HddActivityVisibilityChanged,
    JunkFiles
}

/// <summary>
/// One published message: its kind and, for some kinds, a value (a drive's record, a flag).
/// </summary>
public class DriveDataSnapshot
{
    public readonly EventKind Kind;
    public readonly object Value;

    public DriveDataSnapshot(EventKind kind) : this(kind, null)
    {
    }

    public DriveDataSnapshot(EventKind kind, object value)
    {
        Kind = kind;
        Value = value;
    }
}

public delegate void EventCallback(DriveDataSnapshot data);

/// <summary>
/// Hands each published message, on the publisher's thread, to every callback subscribed to its
/// kind.
/// </summary>
public class EventBus
{
    private static readonly EventBus instance = new EventBus();
    private readonly Dictionary<EventKind, List<EventCallback>> subscribers = new Dictionary<EventKind, List<EventCallback>>();

    public static EventBus Instance()
    {
        return instance;
    }

    public void Subscribe(EventCallback callback, EventKind[] kinds)
    {
        lock (subscribers)
        {
            foreach (EventKind kind in kinds)
            {
                List<EventCallback> list;
                if (!subscribers.TryGetValue(kind, out list))
                    subscribers[kind] = list = new List<EventCallback>();
                list.Add(callback);
            }
        }
    }

    public void Publish(EventKind kind)
    {
        Publish(new DriveDataSnapshot(kind));
    }

    public void Publish(DriveDataSnapshot data)
    {
        EventCallback[] callbacks;
        lock (subscribers)
        {
            List<EventCallback> list;
            if (!subscribers.TryGetValue(data.Kind, out list))
                return;
            callbacks = list.ToArray();
        }
        foreach (EventCallback callback in callbacks)
            callback(data);
    }
}
