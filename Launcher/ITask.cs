/// <summary>
/// The contract the manager polls: name, work, startup flag, interval in seconds, and thread.
/// </summary>
public interface ITask {
    string GetName();

    void Execute();

    bool IsEnabled();

    double GetInterval();

    bool RunsInBackground();
    }
