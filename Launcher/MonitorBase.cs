/// <summary>
/// A task that keeps watching between runs; TaskManager stops each one when its loop ends.
/// </summary>
public abstract class MonitorBase
{
    public virtual void Stop()
    {
    }
}
