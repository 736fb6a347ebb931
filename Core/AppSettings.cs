using System;
using System.Globalization;
using Microsoft.Win32;

/// <summary>
/// The program's settings, kept as text values under HKCU\Software\HDD Observer. A getter returns
/// the caller's default while the value is missing or unreadable; SetValue stores a value.
/// </summary>
public static class AppSettings
{
    public const string KeyPath = @"Software\HDD Observer";

    public static bool GetValue(string key, bool defaultValue)
    {
        bool value;
        return bool.TryParse(Read(key), out value) ? value : defaultValue;
    }

    public static int GetValue(string key, int defaultValue)
    {
        int value;
        return int.TryParse(Read(key), NumberStyles.Integer, CultureInfo.InvariantCulture, out value) ? value : defaultValue;
    }

    public static DateTime GetValue(string key, DateTime defaultValue)
    {
        DateTime value;
        return DateTime.TryParse(Read(key), CultureInfo.InvariantCulture, DateTimeStyles.RoundtripKind, out value) ? value : defaultValue;
    }

    public static string GetString(string key, string defaultValue)
    {
        return Read(key) ?? defaultValue;
    }

    public static void SetValue(string key, string value)
    {
        using (RegistryKey settings = Registry.CurrentUser.CreateSubKey(KeyPath))
            settings.SetValue(key, value);
    }

    private static string Read(string key)
    {
        using (RegistryKey settings = Registry.CurrentUser.OpenSubKey(KeyPath))
            return settings == null ? null : settings.GetValue(key) as string;
    }
}
