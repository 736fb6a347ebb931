using System;
using System.Collections.Generic;
using HDDObserver.Implementation;
using HDDObserver.Implementation.CS;

/// <summary>
/// One physical drive's last health reading (kept by the health check, one per serial number):
/// a name, b capacity, c S.M.A.R.T. capable, d work time, e temperature, f detail lines,
/// g health, h performance, i attributes, j the letters of its logical drives, l when read,
/// m serial number. GetDrives() holds its logical drives; GetName() is the name the main window
/// lists it under.
/// </summary>
public class DriveSnapshot
{
    public string a;
    public string b;
    public bool c;
    public int d;
    public int e;
    public string[] f;
    public float g;
    public float h;
    public SmartAttribute[] i;
    public char[] j;
    public DateTime l;
    public string m;
    private readonly List<DiskDrive> drives = new List<DiskDrive>();

    public DriveSnapshot(string name, string capacity, bool smart, int workTime, int temperature, string[] detailedInfo,
        float health, float performance, SmartAttribute[] attributes, char[] letters, DateTime read, string serialNumber)
    {
        a = name;
        b = capacity;
        c = smart;
        d = workTime;
        e = temperature;
        f = detailedInfo;
        g = health;
        h = performance;
        i = attributes;
        j = letters;
        l = read;
        m = serialNumber;
    }

    public List<DiskDrive> GetDrives()
    {
        return drives;
    }

    public string GetName()
    {
        return a;
    }
}
