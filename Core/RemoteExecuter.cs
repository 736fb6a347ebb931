using System;
using System.Collections.Generic;
using System.Runtime.CompilerServices;

public class RemoteExecuter : MarshalByRefObject
{

    /// <summary>
    /// Static, so every instance shares one subscriber list and OnChanged on any instance notifies
    /// all handlers.
    /// </summary>
    private static EventHandler changed;
    public static event EventHandler Changed
    {
        // Synchronized on a static accessor locks on the type, so concurrent subscribes and
        // unsubscribes run one at a time.
        [MethodImpl(MethodImplOptions.Synchronized)]
        add
        {
            changed = (EventHandler)System.Delegate.Combine(changed, value);
        }
        [MethodImpl(MethodImplOptions.Synchronized)]
        remove
        {
            changed = (EventHandler)System.Delegate.Remove(changed, value);
        }
    }

    public void OnChanged()
    {
        // Null means no handlers are attached.
        if (changed != null)
        {
            changed(this, EventArgs.Empty);
        }
    }



}
