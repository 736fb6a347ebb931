/*
 * Imports kernel32's SetProcessWorkingSetSize, which sets a process's minimum and maximum
 * working-set sizes.
 */
using System;
using System.Runtime.InteropServices;

internal static class NativeMethods
{
    [DllImport("kernel32.dll")]
    public static extern bool SetProcessWorkingSetSize(IntPtr process, int minimumWorkingSetSize, int maximumWorkingSetSize);
}
