/*
 * An attribute for assemblies only, holding a version string, a priority and an updateable flag.
 * These are set once by the constructor and read through getter-only properties. Note that the
 * constructor takes them in the order version, priority, isUpdateable.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>
/// ComVisible(false) keeps this type out of COM type exposure.
/// </summary>
[AttributeUsage(AttributeTargets.Assembly)]
[ComVisible(false)]
public sealed class ZalrozoDTUpdateable : Attribute
    {
        private string version;
        private bool isUpdateable;
        private int priority;

        public ZalrozoDTUpdateable(string version, int priority, bool isUpdateable)
        {
            this.version = version;
            this.priority = priority;
            this.isUpdateable = isUpdateable;

        }

        public string Version
        {
            get
            {
                return version;
            }

        }

        public bool IsUpdateable
        {
            get
            {
                return isUpdateable;
            }

        }

        public int Priority
        {
            get
            {
                return priority;
            }

        }
    }
