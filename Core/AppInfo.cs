using System;
using System.Collections.Specialized;
using System.Globalization;
using System.IO;
using System.Net;
using System.Text;

[assembly: System.Reflection.AssemblyVersion("1.0.0.0")]

/// <summary>
/// The product's version and its trial and registration state. The trial runs TrialDays from the
/// first-run date kept in the settings (HKCU\Software\HDD Observer\FirstRunDate); a registration
/// counts only while the licence server accepts its name and key. g() reads the state again and
/// raises StateChanged (b) when it changed.
/// </summary>
public static class AppInfo
{
    public const int TrialDays = 30;

    /// <summary>
    /// Where the program's servers (news, latest version, statistics) answer while the
    /// "ServerAddress" setting names no other; the licence server answers here whatever it says.
    /// </summary>
    public const string DefaultServerAddress = "http://localhost:47811/";

    public static readonly string Version = typeof(AppInfo).Assembly.GetName().Version.ToString();

    private static readonly object sync = new object();
    private static bool loaded;
    private static bool registered;
    private static int daysLeft;
    private static EventHandler stateChanged;

    public static void b(EventHandler handler)
    {
        lock (sync)
            stateChanged += handler;
    }

    /// <summary>
    /// Days left of the trial.
    /// </summary>
    public static int d()
    {
        Load();
        return daysLeft;
    }

    /// <summary>
    /// The trial is over and the program is not registered.
    /// </summary>
    public static bool e()
    {
        Load();
        return !registered && daysLeft <= 0;
    }

    /// <summary>
    /// Registered.
    /// </summary>
    public static bool f()
    {
        Load();
        return registered;
    }

    /// <summary>
    /// Reads the trial and registration state again; on the first run it keeps today as the
    /// first-run date.
    /// </summary>
    public static void g()
    {
        EventHandler handler;
        lock (sync)
        {
            // Only a missing date is a first run; one that cannot be read, or lies after today,
            // leaves no days of trial.
            DateTime firstRun = AppSettings.GetValue("FirstRunDate", DateTime.MinValue);
            if (AppSettings.GetString("FirstRunDate", null) == null)
            {
                firstRun = DateTime.Now;
                AppSettings.SetValue("FirstRunDate", firstRun.ToString("o", CultureInfo.InvariantCulture));
            }
            else if (firstRun.Date > DateTime.Now.Date)
                firstRun = DateTime.MinValue;
            int days = Math.Max(0, Math.Min(TrialDays, TrialDays - (DateTime.Now.Date - firstRun.Date).Days));

            string name = AppSettings.GetString("RegistrationName", null);
            string key = AppSettings.GetString("RegistrationKey", null);
            string answer;
            bool nowRegistered = name != null && key != null && Verify(name, key, out answer);

            bool changed = loaded && (days != daysLeft || nowRegistered != registered);
            daysLeft = days;
            registered = nowRegistered;
            loaded = true;
            handler = changed ? stateChanged : null;
        }
        if (handler != null)
            handler(null, EventArgs.Empty);
    }

    /// <summary>
    /// Registers name and key when the licence server accepts them; otherwise answer tells why not
    /// and the state stays as it was.
    /// </summary>
    public static bool Register(string name, string key, out string answer)
    {
        if (!Verify(name, key, out answer))
            return false;
        AppSettings.SetValue("RegistrationName", name);
        AppSettings.SetValue("RegistrationKey", key);
        g();
        return true;
    }

    /// <summary>
    /// Whether the user lets the program send its usage statistics ("SendStatistics", off until set).
    /// </summary>
    public static bool CanSendStatistics()
    {
        return AppSettings.GetValue("SendStatistics", false);
    }

    /// <summary>
    /// The address of path on the program's servers ("ServerAddress" setting).
    /// </summary>
    public static string ServerUrl(string path)
    {
        return new Uri(new Uri(AppSettings.GetString("ServerAddress", DefaultServerAddress)), path).ToString();
    }

    private static void Load()
    {
        if (!loaded)
            g();
    }

    /// <summary>
    /// Asks the licence server about name and key: only its answer "accepted" registers.
    /// </summary>
    private static bool Verify(string name, string key, out string answer)
    {
        NameValueCollection form = new NameValueCollection();
        form.Add("name", name);
        form.Add("key", key);
        try
        {
            using (WebClient client = new WebClient())
                answer = Encoding.UTF8.GetString(client.UploadValues(new Uri(new Uri(DefaultServerAddress), "license"), form));
        }
        catch (WebException ex)
        {
            answer = ex.Message;
            if (ex.Response != null)
                using (StreamReader reader = new StreamReader(ex.Response.GetResponseStream()))
                    answer = reader.ReadToEnd();
            return false;
        }
        return answer == "accepted";
    }
}
