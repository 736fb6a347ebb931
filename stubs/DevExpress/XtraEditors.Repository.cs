// Stand-in for DevExpress.XtraEditors.Repository (not the real DevExpress library).
// Repository items hold an editor's settings; SpinEdit applies its own to a NumericUpDown.

using System;
using System.Collections.ObjectModel;
using System.ComponentModel;
using DevExpress.XtraEditors.Controls;

namespace DevExpress.XtraEditors.Repository
{
    public class RepositoryItem : Component, ISupportInitialize
    {
        private int initCount;

        public string Name { get; set; }

        public bool AutoHeight { get; set; } = true;

        internal bool IsInitializing
        {
            get { return initCount > 0; }
        }

        public void BeginInit()
        {
            initCount++;
        }

        public void EndInit()
        {
            if (initCount > 0 && --initCount == 0) OnChanged();
        }

        // Called when a setting changes outside BeginInit/EndInit, and at EndInit.
        internal virtual void OnChanged()
        {
        }
    }

    /// <summary>
    /// Adds nothing to RepositoryItem in this stub, unlike DevExpress's hyperlink repository item,
    /// which has its own link settings and events such as OpenLink.
    /// </summary>
    public class RepositoryItemHyperLinkEdit : RepositoryItem
    {
    }

    public class RepositoryItemCollection : Collection<RepositoryItem>
    {
        public void AddRange(RepositoryItem[] items)
        {
            foreach (RepositoryItem item in items) Add(item);
        }
    }

    public class EditorButtonCollection : Collection<EditorButton>
    {
        public void AddRange(EditorButton[] buttons)
        {
            foreach (EditorButton button in buttons) Add(button);
        }
    }

    public class MaskProperties
    {
        internal Action Changed;
        private string editMask;

        // "N<digits>" sets the number of decimal places shown.
        public string EditMask
        {
            get { return editMask; }
            set
            {
                editMask = value;
                if (Changed != null) Changed();
            }
        }
    }

    public class RepositoryItemSpinEdit : RepositoryItem
    {
        internal Action Changed;
        private readonly EditorButtonCollection buttons = new EditorButtonCollection();
        private readonly MaskProperties mask = new MaskProperties();
        private bool isFloatValue = true;
        private decimal minValue;
        private decimal maxValue;

        public RepositoryItemSpinEdit()
        {
            mask.Changed = OnChanged;
        }

        public EditorButtonCollection Buttons
        {
            get { return buttons; }
        }

        public MaskProperties Mask
        {
            get { return mask; }
        }

        // False: whole numbers only.
        public bool IsFloatValue
        {
            get { return isFloatValue; }
            set { isFloatValue = value; OnChanged(); }
        }

        // MinValue and MaxValue both 0 means no limits.
        public decimal MinValue
        {
            get { return minValue; }
            set { minValue = value; OnChanged(); }
        }

        public decimal MaxValue
        {
            get { return maxValue; }
            set { maxValue = value; OnChanged(); }
        }

        internal override void OnChanged()
        {
            if (!IsInitializing && Changed != null) Changed();
        }
    }
}
