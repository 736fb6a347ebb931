using System;
using System.Collections;

public static class MeasurementTracker {
	public static int FirstCounter;
	public static int SecondCounter;
	public static int ThirdCounter;
	public static int FourthCounter;
	public static int FifthCounter;
	public static float ActivityFactor = 1f;

	private static float _Value;
	public static float Value {
		get { return _Value; }
		set {
			_Value = value;
			if (OnValueChanged != null)
				OnValueChanged(null, EventArgs.Empty);
		}
	}

	public static void StoreValue(string aKey, int aTemprature) {
		lock (SmartTable) {
			SmartTable[aKey] = aTemprature;
		}
	}

	public static int ComputeAverage() {
		lock (SmartTable) {
			int count = 0;
			int sum = 0;
			foreach (DictionaryEntry entry in SmartTable) {
				sum += (int)entry.Value;
				++count;
			}

			return count > 0 ? sum / count : 0;
		}
	}

	private static Hashtable SmartTable = new Hashtable();

	private static event EventHandler OnValueChanged;

	#region Events
	public static event EventHandler ValueChanged {
		add { OnValueChanged += value; }
		remove { OnValueChanged -= value; }
	}
	#endregion
}
