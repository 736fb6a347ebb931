using System;
using System.Collections.Generic;
using System.IO;

/// <summary>
/// The languages the program can show: English (the texts in the code) and one file per language,
/// Languages\&lt;name&gt;.lng beside the program, of "id=text" lines. The chosen one is kept in the
/// Language setting and loaded into Localizer's table at start.
/// </summary>
public static class LanguageService
{
    public const string DefaultLanguage = "English";

    private static string Folder
    {
        get { return Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Languages"); }
    }

    public static string[] GetLanguages()
    {
        List<string> languages = new List<string> { DefaultLanguage };
        if (Directory.Exists(Folder))
        {
            foreach (string file in Directory.GetFiles(Folder, "*.lng"))
                languages.Add(Path.GetFileNameWithoutExtension(file));
        }
        return languages.ToArray();
    }

    public static string GetCurrentLanguage()
    {
        return AppSettings.GetString("Language", DefaultLanguage);
    }

    public static void SetLanguage(string language)
    {
        AppSettings.SetValue("Language", language);
    }

    /// <summary>
    /// Fills Localizer's table from the chosen language's file; English, or a missing file, leaves
    /// it empty so the code's own texts show.
    /// </summary>
    public static void Load()
    {
        string file = Path.Combine(Folder, GetCurrentLanguage() + ".lng");
        lock (Localizer.Texts)
        {
            Localizer.Texts.Clear();
            if (!File.Exists(file))
                return;
            foreach (string line in File.ReadAllLines(file))
            {
                int split = line.IndexOf('=');
                int id;
                if (split > 0 && int.TryParse(line.Substring(0, split), out id))
                    Localizer.Texts[id] = line.Substring(split + 1).Replace("\\n", "\n");
            }
        }
    }
}
