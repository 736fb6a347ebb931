/*
 * Assembly-only attribute holding an address, integer version and enabled flag, fixed by its
 * constructor since the setters are private.
 */
using System;
using System.Runtime.InteropServices;

[ComVisible(false)]
[AttributeUsage(AttributeTargets.Assembly)]
public sealed class ZalrozoDTUpdateable : Attribute {
	public string Address { get; private set; }

	public bool Enabled { get; private set; }

	public int Version { get; private set; }

	/// <summary>
	/// Stores arguments unchecked, so a null address or negative version is kept as given.
	/// </summary>
	public ZalrozoDTUpdateable(string address, int version, bool enabled) {
		Address = address;
		Version = version;
		Enabled = enabled;
	}
}
