using System;
using HDDObserver.Implementation;

/// <summary>
/// The object the service publishes over IPC (ServiceHost) and the program reaches through
/// ServiceProxy. It reads the drives with the service's SmartReader (ServiceHost.Reader).
/// </summary>
public class IRemoteService : MarshalByRefObject
{
    public static DateTime LastAccess;

    public void UpdateLastAccess()
    {
        LastAccess = DateTime.Now;
    }

    public int GetDriveCount()
    {
        return ServiceHost.Reader.DriveCount();
    }

    public SmartReader GetReader(int drive)
    {
        return ServiceHost.Reader.Read(drive);
    }
}
