using System.Collections.Generic;

/// <summary>
/// Looks a text up by its id in the chosen language's table and falls back to the English text
/// given by the caller. Arguments, when given, are formatted into the text.
/// </summary>
public static class Localizer
{
    public static readonly Dictionary<int, string> Texts = new Dictionary<int, string>();

    public static string GetString(int id, string text, params object[] args)
    {
        string found;
        lock (Texts)
        {
            if (Texts.TryGetValue(id, out found))
                text = found;
        }
        return args == null || args.Length == 0 ? text : string.Format(text, args);
    }
}
