/*
 * Gives managed access to fixed-size native defragmentation structures, which are passed around
 * only as raw pointers. The wrapper classes read typed values at byte offsets inside those
 * structures. DefragWrapper turns native pointers into managed values and forwards them to virtual
 * On* hooks that subclasses override. It also keeps a run-state integer in unmanaged memory, which
 * Stop uses to signal a stop and then wait on.
 */
using System.Runtime.InteropServices;
using System.Threading;
using System.Windows.Forms;

/// <summary>
/// Size reserves 640 bytes, so the single long field only fixes alignment and the rest is an opaque
/// blob read through pointers; the other two structs follow the same pattern.
/// </summary>
[StructLayout(LayoutKind.Sequential, Size = 640)]
public struct DefragDataStruct
{
	private long data;
}

[StructLayout(LayoutKind.Sequential, Size = 24)]
public struct FragmentListStruct
{
	private long data;
}

[StructLayout(LayoutKind.Sequential, Size = 136)]
public struct ItemStruct
{
	private long data;
}

namespace HDDObserver.Implementation.DF
{
	public unsafe class FragmentList
	{
		public void* nativeList = null;
		public FragmentList(FragmentListStruct* list)
		{
			nativeList = list;
		}

		public ulong Lcn
		{
			get
			{
				// Reads the first 8 bytes as a signed long and reinterprets the bits as unsigned.
				return (ulong) *(long*) nativeList;
			}
		}
	}

	public class Dummy
	{
	}

	public unsafe class DefragItem
	{
		void* nativeStruct = null;
		public DefragItem(ItemStruct* item)
		{
			nativeStruct = item;
		}
	}

	public unsafe class DefragData
	{
		private void* nativeStruct = null;
		public DefragData(DefragDataStruct* data)
		{
			nativeStruct = data;
		}

		public int Step
		{
			get
			{
				return *(int*) nativeStruct;
			}
		}

		public ulong StepDone
		{
			get
			{
				// Reads a 32-bit value at the offset and widens it to ulong, so the upper 32 bits
				// are always zero; the next three properties work the same way.
				return *(uint*) ((byte*) nativeStruct + DefragWrapper.StepDoneOffset);
			}
		}

		public ulong StepTodo
		{
			get
			{
				return *(uint*) ((byte*) nativeStruct + DefragWrapper.StepTodoOffset);
			}
		}

		public ulong CountFragmentedClusters
		{
			get
			{
				return *(uint*) ((byte*) nativeStruct + DefragWrapper.FragmentedOffset);
			}
		}

		public ulong CountAllClusters
		{
			get
			{
				return *(uint*) ((byte*) nativeStruct + DefragWrapper.ClustersOffset);
			}
		}

		public string MountPoint
		{
			get
			{
				// Reads a null-terminated UTF-16 string stored inline in the struct.
				return Marshal.PtrToStringUni((System.IntPtr) ((byte*) nativeStruct + DefragWrapper.DriveOffset));
			}
		}
	}


	public unsafe partial class DefragWrapper
	{
		public static DefragWrapper Instance = null;

		public int stepDone = 0;
		public int stepTodo = 0;
		public int step = 0;
		public string currentItem = null; 
		public string currentDrive = null;
		public int fragmentedClusters = 0;
		public uint ClustersCount;
		private bool showDebugMessages = false;
		private int showDebugLevel = 5;

		/// <summary>
		/// The flag lives in unmanaged memory, so its address stays fixed for pointer access; it
		/// holds 0 at construction.
		/// </summary>
		public int* running = (int*) Marshal.AllocHGlobal(4);

		public DefragWrapper()
		{
			Instance = this;
			*running = 0;
		}
		public void Stop([MarshalAs(UnmanagedType.U1)] bool wait)
		{
			// With wait=true, waitTime is 0 and msPassed never grows, so 0 > 0 stays false and the
			// loop polls every 100 ms until *running becomes 2. With wait=false, waitTime is -1
			// and Stop returns without waiting.
			int waitTime = -1;
			if (wait)
				waitTime = 0;

			int msPassed = 0;
			if (running != null)
			{
				// Only a 0 becomes 1, so an existing 1 or 2 is left unchanged.
				if (*running == 0)
					*running = 1;

				if (waitTime >= 0)
				{
					while (*running != 2)
					{
						Thread.Sleep(100);

						if (waitTime > 0)
							msPassed += 100;

						if (msPassed > waitTime)
							break;
					}
				}
			}
		}

		public bool ShowDebugMessages
		{
			[param : MarshalAs(UnmanagedType.U1)]
			set
			{
				showDebugMessages = value;
			}
			[return : MarshalAs(UnmanagedType.U1)]
			get
			{
				return showDebugMessages;
			}
		}

		public int ShowDebugLevel
		{
			set
			{
				showDebugLevel = value;
			}
			get
			{
				return showDebugLevel;
			}
		}

		#region "Public methods"
		protected virtual void OnClearScreen(string Message, object[] list) { }
		protected virtual void OnShowStatus(DefragData data) { }
		protected virtual void OnShowDebug(int level, DefragItem item, string message, object[] list) { }
		protected virtual void OnDrawCluster(ulong clusterStart, ulong clusterEnd, int Color) { }
		protected virtual void OnShowAnalyze(DefragData data, DefragItem item) { }
		protected virtual void OnShowMove(string item, ulong clusters, ulong fromLocation, ulong toLocation, ulong fromVcn) { }
		public void ClearScreen(char* Message, object[] list)
		{
			// The string is built by reading chars up to the first null.
			OnClearScreen(new string(Message), list);
		}
		public void ShowStatus(DefragDataStruct* Data)
		{
			ReadData(Data, null);
		}
		public void DrawCluster(DefragDataStruct* Data, ulong ClusterStart, ulong ClusterEnd, int Color)
		{
			// ReadData runs on Data before the hook receives the cluster range.
			ReadData(Data, null);
			OnDrawCluster(ClusterStart, ClusterEnd, Color);
		}
		public void ShowAnalyze(DefragDataStruct* Data, ItemStruct* Item)
		{
			ReadData(Data, Item);
		}
		#endregion
	}
}
