using System.ServiceProcess;
using HDDObserver.Implementation;

/// <summary>
/// HDD Observer Service: reads the drives for the program and serves them over IPC (ServiceHost).
/// </summary>
public class ObserverService : ServiceBase
{
    public const string Name = "HDD Observer Service";

    public ObserverService()
    {
        ServiceName = Name;
    }

    protected override void OnStart(string[] args)
    {
        ServiceHost.Reader = new SmartReader();
        ServiceHost.RegisterService();
    }

    static void Main()
    {
        ServiceBase.Run(new ObserverService());
    }
}
