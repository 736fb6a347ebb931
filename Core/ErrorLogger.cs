using System;
using System.IO;
using System.Windows.Forms;

/// <summary>
/// Writes the program's log (LogPaths.GetLogFilePath()) and shows its message boxes.
/// </summary>
public static class ErrorLogger
{
    public static void d(string message)
    {
        Write("INFO", message);
    }

    public static void c(Exception ex)
    {
        LogError(ex);
    }

    /// <summary>
    /// An error the user must see: logged, then shown.
    /// </summary>
    public static void c(string message)
    {
        Write("ERROR", message);
        MessageBox.Show(message, LogPaths.p, MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    public static void LogError(Exception ex)
    {
        LogError(null, ex);
    }

    public static void LogError(string message, Exception ex)
    {
        Write("ERROR", message + ex);
    }

    public static void LogWarning(Exception ex)
    {
        Write("WARNING", ex.ToString());
    }

    public static DialogResult AskQuestion(string question, IWin32Window owner = null)
    {
        return MessageBox.Show(owner, question, LogPaths.p, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
    }

    public static void ShowWarning(string message)
    {
        MessageBox.Show(message, LogPaths.p, MessageBoxButtons.OK, MessageBoxIcon.Warning);
    }

    private static void Write(string level, string message)
    {
        try
        {
            lock (typeof(ErrorLogger))
            {
                Directory.CreateDirectory(LogPaths.s);
                File.AppendAllText(LogPaths.GetLogFilePath(), string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, level, message, Environment.NewLine));
            }
        }
        catch (IOException)
        {
        }
    }
}
