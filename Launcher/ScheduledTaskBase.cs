/*
 * Base for tasks that announce each finished run: ITask.Execute goes through RunCycle, so
 * subclasses only implement the abstract Execute, and listeners on the completed event hear of
 * each run.
 */
using System;
using System.Runtime.CompilerServices;

public abstract class ScheduledTaskBase : ITask
{
    public void RunCycle()
    {
        this.Execute();
        // If Execute throws, completed is not raised and the exception passes to the caller.
        if (this.completed != null)
        {
            this.completed(this, EventArgs.Empty);
        }
    }

    public abstract string GetName();

    public abstract double GetInterval();

    public abstract bool IsEnabled();

    public abstract bool RunsInBackground();

    public abstract void Execute();

    void ITask.Execute()
    {
        this.RunCycle();
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void AddCompleted(EventHandler handler)
    {
        this.completed += handler;
    }

    [MethodImpl(MethodImplOptions.Synchronized)]
    public void RemoveCompleted(EventHandler handler)
    {
        this.completed -= handler;
    }

    protected ScheduledTaskBase()
    {
    }

    private EventHandler completed;
}
