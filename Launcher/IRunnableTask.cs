/// <summary>
/// A task with its own due state, which the scheduler times against user idle time.
/// </summary>
interface IRunnableTask : ITask
    {
    void Run();
    bool IsDue();
    bool IsStarted();
    }
