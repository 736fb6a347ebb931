using System.Runtime.InteropServices;

namespace HDDObserver.Implementation.DF
{
    /// <summary>
    /// The call into the native engine (libdefragengine; stubs/defrag stands in for it), which fills
    /// the wrapper's data block, calls its callbacks and watches its running flag.
    /// </summary>
    public unsafe partial class DefragWrapper
    {
        public const int AnalyzeMode = 0, DefragmentMode = 1;

        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void ClearScreenCallback(char* Message);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void ShowStatusCallback(DefragDataStruct* Data);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void DrawClusterCallback(DefragDataStruct* Data, ulong ClusterStart, ulong ClusterEnd, int Color);
        [UnmanagedFunctionPointer(CallingConvention.Cdecl)]
        private delegate void ShowAnalyzeCallback(DefragDataStruct* Data, ItemStruct* Item);

        [DllImport("defragengine", CallingConvention = CallingConvention.Cdecl, CharSet = CharSet.Unicode)]
        private static extern int DefragRun(string Drive, int Mode, int Speed, double FreeSpace, int* Running, DefragDataStruct* Data,
            ClearScreenCallback clearScreen, ShowStatusCallback showStatus, DrawClusterCallback drawCluster, ShowAnalyzeCallback showAnalyze);

        /// <summary>
        /// The engine's data block. The DefragData handed to the handlers read it, so it lives as long as the wrapper.
        /// </summary>
        private DefragDataStruct* data = (DefragDataStruct*) Marshal.AllocHGlobal(sizeof(DefragDataStruct));

        /// <summary>
        /// Runs the engine on a drive in AnalyzeMode or DefragmentMode at Speed percent, keeping FreeSpace
        /// percent free, until it is done or Stop asks. A stop asked before the run starts is kept.
        /// Returns 0 when done, 1 when stopped, -1 when the drive cannot be read.
        /// </summary>
        public int Run(string Drive, int Mode, int Speed, double FreeSpace)
        {
            if (*running == 2)
                *running = 0;
            return DefragRun(Drive, Mode, Speed, FreeSpace, running, data,
                Message => ClearScreen(Message, null), ShowStatus, DrawCluster, ShowAnalyze);
        }
    }
}
