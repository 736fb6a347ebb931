/*
 * Checks the trial and registration rules by writing settings through AppSettings, or straight
 * into the registry key at AppSettings.KeyPath, then calling AppInfo.g before reading AppInfo.d, e
 * and f. The day cases describe a 30-day trial counted from FirstRunDate and floored at zero: 12
 * days ago leaves 18, while 30 and 45 days ago both leave 0 and count as expired. All tests here
 * share that one registry key, so each first sets the values it depends on.
 */
using System;
using System.Globalization;
using Xunit;

public class AppInfoTests
{
    [Theory]
    [InlineData(0, 30, false)]
    [InlineData(12, 18, false)]
    [InlineData(30, 0, true)]
    [InlineData(45, 0, true)]
    public void CountsTrialDaysFromTheFirstRunDate(int daysAgo, int daysLeft, bool expired)
    {
        // Format "o" writes the full date, time and offset in one fixed form, independent of the
        // machine's culture.
        AppSettings.SetValue("FirstRunDate", DateTime.Now.AddDays(-daysAgo).ToString("o", CultureInfo.InvariantCulture));
        AppInfo.g();
        Assert.Equal(daysLeft, AppInfo.d());
        Assert.Equal(expired, AppInfo.e());
    }

    [Theory]
    [InlineData(null, 30)]
    [InlineData("not a date", 0)]
    [InlineData("ten days ahead", 0)]
    public void OnlyAMissingFirstRunDateStartsATrial(string stored, int daysLeft)
    {
        // This goes round AppSettings so that a text that is no date, or a date ten days ahead, is
        // stored exactly as given; null removes the value instead.
        using (Microsoft.Win32.RegistryKey settings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AppSettings.KeyPath))
        {
            if (stored == null)
                settings.DeleteValue("FirstRunDate", false);
            else
                settings.SetValue("FirstRunDate", stored == "ten days ahead" ? DateTime.Now.AddDays(10).ToString("o", CultureInfo.InvariantCulture) : stored);
        }
        AppInfo.g();
        Assert.Equal(daysLeft, AppInfo.d());
        Assert.Equal(daysLeft == 0, AppInfo.e());
        // The value must be present afterwards in every case, including the one where it was
        // deleted.
        Assert.NotNull(AppSettings.GetString("FirstRunDate", null));
    }

    [Fact]
    public void RefusedRegistrationLeavesTheProgramUnregistered()
    {
        // Forty days back is past the 30-day trial, so after the refusal the program must count as
        // expired.
        AppSettings.SetValue("FirstRunDate", DateTime.Now.AddDays(-40).ToString("o", CultureInfo.InvariantCulture));
        string answer;
        // Register must fail, and no RegistrationKey may be stored after the refusal.
        Assert.False(AppInfo.Register("Some User", "ABCD-EFGH-IJKL", out answer));
        AppInfo.g();
        Assert.False(AppInfo.f());
        Assert.True(AppInfo.e());
        Assert.Null(AppSettings.GetString("RegistrationKey", null));
    }

    [Fact]
    public void StoredKeyStillGoesThroughTheLicenceServer()
    {
        AppSettings.SetValue("RegistrationName", "Some User");
        AppSettings.SetValue("RegistrationKey", "ABCD-EFGH-IJKL");
        try
        {
            AppInfo.g();
            Assert.False(AppInfo.f());
        }
        finally
        {
            // The name and key are removed even when an assertion fails, because every test here
            // uses the same registry key.
            using (Microsoft.Win32.RegistryKey settings = Microsoft.Win32.Registry.CurrentUser.CreateSubKey(AppSettings.KeyPath))
            {
                settings.DeleteValue("RegistrationName", false);
                settings.DeleteValue("RegistrationKey", false);
            }
        }
    }
}
