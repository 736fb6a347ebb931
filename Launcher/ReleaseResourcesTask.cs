/*
 * A task, always enabled with an interval of 30, that passes -1 for both sizes to
 * SetProcessWorkingSetSize to trim this process's working set.
 */
using System.Diagnostics;

public class ReleaseResourcesTask : ITask
{
    public string GetName()
    {
        return "Release Resources";
    }

    public double GetInterval()
    {
        return 30;
    }

    public void Execute()
    {
        NativeMethods.SetProcessWorkingSetSize(Process.GetCurrentProcess().Handle, -1, -1);    
    }

    public bool IsEnabled()
    {
        return true;
    }

    public bool RunsInBackground()
    {
        return false;
    }
}
