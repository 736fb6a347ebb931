using System.Drawing;
using System.IO;

/// <summary>
/// The product's name, home page, the main window's panel colour and where the message panel
/// keeps its messages.
/// </summary>
public static class Project
{
    public const string ProductName = "HDD Observer";
    public const string HomePageUrl = "http://hddobserver.example/";
    public static readonly Color SecondaryDarkColor = Color.FromArgb(100, 111, 131);

    public static string GetMessagesFilePath()
    {
        return Path.Combine(LogPaths.DataFolder, "Messages.xml");
    }
}
