/// <summary>
/// A task with its own running state, which the scheduler times against user idle time and stops
/// when the user comes back.
/// </summary>
interface IRunnableTask : ITask
    {
    void Stop();
    bool IsRunning();
    bool CanStop();
    }
