/*
 * Fixes a 24-byte sequential layout whose first eight bytes hold lcn.
 */
using System.Runtime.InteropServices;

namespace HDDObserver.Implementation.DF
{
    [StructLayout(LayoutKind.Sequential, Size = 24)]
    public struct FileFragmentsStruct
    {
        private long lcn;
    }
}
