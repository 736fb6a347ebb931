/*
 * Reserves a 640-byte sequential block; only its first eight bytes are declared.
 */
using System.Runtime.InteropServices;

namespace HDDObserver.Implementation.DF
{
    [StructLayout(LayoutKind.Sequential, Size = 640)]
    public struct FragmentationDataStruct
    {
        private long data;
    }
}
