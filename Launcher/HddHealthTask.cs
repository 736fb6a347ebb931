/*
 * A placeholder task named "HDD Health": Execute does nothing, IsEnabled returns false and
 * RunsInBackground returns false.
 */
using System.ServiceProcess;
using System.Windows.Forms;

class HddHealthTask : ITask
{
    public string GetName()
    {
        return @"HDD Health";
    }

    public double GetInterval()
    {
        return 0.15;
    }

    public void Execute()
    {
    }

    public bool IsEnabled()
    {
        return false;
    }

    public bool RunsInBackground()
    {
        return false;
    }
}
