using System.Runtime.InteropServices;

namespace HDDObserver.Implementation.DF
{
    /// <summary>
    /// The engine's 640-byte data block: int step at 0, stepDone at 4, stepTodo at 8,
    /// fragmentedClusters at 12, uint clustersCount at 16, and the drive being worked on as a
    /// zero-ended UTF-16 string from 24.
    /// </summary>
    public unsafe partial class DefragWrapper
    {
        internal const int StepDoneOffset = 4, StepTodoOffset = 8, FragmentedOffset = 12, ClustersOffset = 16, DriveOffset = 24;

        /// <summary>
        /// Copies the block's figures into the wrapper's fields, then hands the block on as
        /// status, or as analysis of an item when the engine names one.
        /// </summary>
        public void ReadData(DefragDataStruct* Data, ItemStruct* Item)
        {
            byte* block = (byte*) Data;
            step = *(int*) block;
            stepDone = *(int*) (block + StepDoneOffset);
            stepTodo = *(int*) (block + StepTodoOffset);
            fragmentedClusters = *(int*) (block + FragmentedOffset);
            ClustersCount = *(uint*) (block + ClustersOffset);
            currentDrive = Marshal.PtrToStringUni((System.IntPtr) (block + DriveOffset));
            DefragData data = new DefragData(Data);
            if (Item == null)
                OnShowStatus(data);
            else
                OnShowAnalyze(data, new DefragItem(Item));
        }
    }
}
