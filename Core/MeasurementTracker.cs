/*
 * Holds program-wide drive figures as static fields that any code reads and writes, an Activity
 * value whose setter raises ActivityChanged, and a health table keyed by string whose values
 * ComputeAverageHealth averages under the same lock StoreHealth takes.
 */
using System;
using System.Collections;

public static class MeasurementTracker {
	public static int DriveCount;
	public static int SmartDriveCount;
	public static int MaxTemperature;
	public static int MinHealth;
	public static int MinPerformance;
	public static float ActivityFactor = 1f;

	private static float _Activity;
	public static float Activity {
		get { return _Activity; }
		set {
			// Every set raises the event on the setter's thread with a null sender, even when the
			// value is unchanged.
			_Activity = value;
			if (OnActivityChanged != null)
				OnActivityChanged(null, EventArgs.Empty);
		}
	}

	public static void StoreHealth(string aKey, int aHealth) {
		lock (HealthTable) {
			HealthTable[aKey] = aHealth;
		}
	}

	public static int ComputeAverageHealth() {
		lock (HealthTable) {
			int count = 0;
			int sum = 0;
			foreach (DictionaryEntry entry in HealthTable) {
				sum += (int)entry.Value;
				++count;
			}

			// Integer division truncates: healths 90 and 85 give 87; an empty table gives 0.
			return count > 0 ? sum / count : 0;
		}
	}

	private static Hashtable HealthTable = new Hashtable();

	private static event EventHandler OnActivityChanged;

	#region Events
	public static event EventHandler ActivityChanged {
		add { OnActivityChanged += value; }
		remove { OnActivityChanged -= value; }
	}
	#endregion
}
