/*
 * Checks SmartReader on two drives with fixed data, one healthy and one not. It then reads the
 * same data through the program's path: the reader is handed to ServiceHost, the service is
 * registered, and only then does DiskDriveRegistry connect and serve drive counts, readers and the
 * mapping from drive letters to drives.
 */
using HDDObserver.Implementation;
using Xunit;

public class SmartReaderTests
{
    [Theory]
    [InlineData(0, "WDC WD5000AAKX-00ERMA0", "500 GB", "WD-WCC2E1234567", 35, 6123, true)]
    [InlineData(1, "ST1000DM003-1CH162", "1000 GB", "Z1D2ABCD", 44, 48211, false)]
    public void ReadsIdentifyAndAttributesOfEachDrive(int drive, string model, string capacity, string serial, int temperature, int hours, bool healthy)
    {
        SmartReader reader = new SmartReader().Read(drive);

        Assert.True(reader.IsSmart);
        Assert.Equal(model, reader.HddName);
        Assert.Equal(capacity, reader.Capacity);
        Assert.Equal(serial, reader.SerialNumber);
        Assert.Equal(temperature, reader.Temperature);
        Assert.Equal(hours, reader.WorkTime);
        // An attribute at or below its threshold takes the health to 0.
        Assert.Equal(healthy, reader.Reliability > 0);
        Assert.StartsWith("Performance status:", reader.DetailedInfo[1]);
    }

    [Fact]
    public void ProgramReadsTheDrivesOverTheService()
    {
        ServiceHost.Reader = new SmartReader();
        ServiceHost.RegisterService();
        DiskDriveRegistry.Connect();

        Assert.Equal(2, DiskDriveRegistry.GetInstance().GetDriveCount());
        Assert.True(DiskDriveRegistry.GetInstance().IsSmart(1));
        SmartReader reader = DiskDriveRegistry.GetInstance().GetReader(1);
        Assert.Equal("Z1D2ABCD", reader.SerialNumber);
        // Drive 1 is the unhealthy row above, so its health must be 0 here too.
        Assert.Equal(0f, reader.Reliability);
        // Every fixed drive of this machine is on the first stand-in drive.
        char letter = DiskDriveRegistry.GetInstance().GetDrives()[0].DriveLetter[0];
        // DriveLetters holds the letters as sbyte values, hence the cast.
        Assert.Contains((sbyte)letter, DiskDriveRegistry.GetInstance().GetReader(0).DriveLetters);
        Assert.Same(DiskDriveRegistry.GetInstance().GetDrives()[0], DiskDriveRegistry.GetInstance().GetDrive(letter));
    }
}
