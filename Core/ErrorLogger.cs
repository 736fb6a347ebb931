/*
 * Appends timestamped, levelled lines to the log file and shows message boxes titled with the
 * product name. ShowError both logs and shows, ShowWarning only shows, and AskQuestion returns the
 * user's Yes or No.
 */
using System;
using System.IO;
using System.Windows.Forms;

/// <summary>
/// Writes the program's log (LogPaths.GetLogFilePath()) and shows its message boxes.
/// </summary>
public static class ErrorLogger
{
    public static void LogInfo(string message)
    {
        Write("INFO", message);
    }

    /// <summary>
    /// An error the user must see: logged, then shown.
    /// </summary>
    public static void ShowError(string message)
    {
        Write("ERROR", message);
        MessageBox.Show(message, Project.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Error);
    }

    public static void LogError(Exception ex)
    {
        LogError(null, ex);
    }

    public static void LogError(string message, Exception ex)
    {
        // LogError(ex) passes a null message, which concatenates as empty and leaves only the
        // exception's text.
        Write("ERROR", message + ex);
    }

    public static void LogWarning(Exception ex)
    {
        Write("WARNING", ex.ToString());
    }

    public static DialogResult AskQuestion(string question, IWin32Window owner = null)
    {
        return MessageBox.Show(owner, question, Project.ProductName, MessageBoxButtons.YesNo, MessageBoxIcon.Question);
    }

    public static void ShowWarning(string message)
    {
        MessageBox.Show(message, Project.ProductName, MessageBoxButtons.OK, MessageBoxIcon.Warning);
    }

    private static void Write(string level, string message)
    {
        try
        {
            // Serialises appends from the timer and worker threads. A failed write is dropped
            // without a message.
            lock (typeof(ErrorLogger))
            {
                Directory.CreateDirectory(LogPaths.DataFolder);
                File.AppendAllText(LogPaths.GetLogFilePath(), string.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, level, message, Environment.NewLine));
            }
        }
        catch (IOException)
        {
        }
    }
}
