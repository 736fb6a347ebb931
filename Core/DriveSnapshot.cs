using System;
using System.Collections.Generic;
using HDDObserver.Implementation;
using HDDObserver.Implementation.CS;

/// <summary>
/// One physical drive's last health reading (kept by the health check, one per serial number),
/// with the letters of its logical drives and the time it was read. GetDrives() holds its logical
/// drives; GetName() is the name the main window lists it under.
/// </summary>
public class DriveSnapshot
{
    public string Name;
    public string Capacity;
    public bool IsSmart;
    public int WorkTime;
    public int Temperature;
    public string[] DetailedInfo;
    public float Health;
    public float Performance;
    public SmartAttribute[] Attributes;
    public char[] Letters;
    public DateTime ReadTime;
    public string SerialNumber;
    private readonly List<DiskDrive> drives = new List<DiskDrive>();

    public DriveSnapshot(string name, string capacity, bool smart, int workTime, int temperature, string[] detailedInfo,
        float health, float performance, SmartAttribute[] attributes, char[] letters, DateTime read, string serialNumber)
    {
        Name = name;
        Capacity = capacity;
        IsSmart = smart;
        WorkTime = workTime;
        Temperature = temperature;
        DetailedInfo = detailedInfo;
        Health = health;
        Performance = performance;
        Attributes = attributes;
        Letters = letters;
        ReadTime = read;
        SerialNumber = serialNumber;
    }

    public List<DiskDrive> GetDrives()
    {
        return drives;
    }

    public string GetName()
    {
        return Name;
    }
}
