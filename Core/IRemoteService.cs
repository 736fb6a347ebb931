using System;

/// <summary>
/// The object the service publishes over IPC (ServiceHost) and the program reaches through
/// ServiceProxy.
/// </summary>
public class IRemoteService : MarshalByRefObject
{
    public static DateTime LastAccess;

    public void UpdateLastAccess()
    {
        LastAccess = DateTime.Now;
    }
}
