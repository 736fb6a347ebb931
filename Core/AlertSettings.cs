using System.Collections.Generic;

/// <summary>
/// The alert rules of the Options page: for each key an on/off flag (stored under the key) and a
/// threshold (stored under the key plus "Threshold"). Until the user sets them, a rule reads the
/// defaults its option control gave (SetDefaults), else those the caller passes.
/// </summary>
public static class AlertSettings
{
    private static readonly Dictionary<string, KeyValuePair<int, bool>> defaults = new Dictionary<string, KeyValuePair<int, bool>>();

    public static void SetDefaults(string key, int threshold, bool enabled)
    {
        lock (defaults)
            defaults[key] = new KeyValuePair<int, bool>(threshold, enabled);
    }

    public static bool IsEnabled(string key, bool defaultValue = false)
    {
        KeyValuePair<int, bool> rule;
        lock (defaults)
            if (defaults.TryGetValue(key, out rule))
                defaultValue = rule.Value;
        return AppSettings.GetValue(key, defaultValue);
    }

    public static int GetThreshold(string key, int defaultValue = 0)
    {
        KeyValuePair<int, bool> rule;
        lock (defaults)
            if (defaults.TryGetValue(key, out rule))
                defaultValue = rule.Key;
        return AppSettings.GetValue(key + "Threshold", defaultValue);
    }

    public static void SetEnabled(string key, bool enabled)
    {
        AppSettings.SetValue(key, enabled.ToString());
    }

    public static void SetThreshold(string key, int threshold)
    {
        AppSettings.SetValue(key + "Threshold", threshold.ToString());
    }
}
