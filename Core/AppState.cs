/// <summary>
/// Whether the program is on its way out: set before the main window closes for good, so closing
/// no longer only hides it.
/// </summary>
public static class AppState
{
    private static volatile bool exiting;

    public static bool IsExiting()
    {
        return exiting;
    }

    public static void SetExiting(bool value)
    {
        exiting = value;
    }
}
