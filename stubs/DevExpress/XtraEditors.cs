// Stand-in for DevExpress.XtraEditors (not the real DevExpress library).
// XtraForm is a plain Form; SpinEdit is a NumericUpDown inside a Control.

using System;
using System.Drawing;
using System.Globalization;
using System.Windows.Forms;
using DevExpress.XtraEditors.Repository;

namespace DevExpress.XtraEditors
{
    public class XtraForm : Form
    {
    }

    public class SpinEdit : Control
    {
        // Bounds used when MinValue and MaxValue are both 0 (no limits).
        private const decimal NoLimit = 999999999999m;

        private readonly NumericUpDown box = new NumericUpDown();
        private readonly RepositoryItemSpinEdit properties = new RepositoryItemSpinEdit();
        private bool applying;

        public event EventHandler ValueChanged;
        public event EventHandler EditValueChanged;

        public SpinEdit()
        {
            SetStyle(ControlStyles.Selectable, false);
            properties.Changed = ApplyProperties;
            box.Dock = DockStyle.Fill;
            // Even without limits this stub clamps values to plus or minus 999999999999.
            // DevExpress's SpinEdit sets no bound when MinValue and MaxValue are both 0.
            box.Minimum = -NoLimit;
            box.Maximum = NoLimit;
            box.Value = 0m;
            box.ValueChanged += BoxValueChanged;
            Controls.Add(box);
            ApplyProperties();
        }

        public RepositoryItemSpinEdit Properties
        {
            get { return properties; }
        }

        public decimal Value
        {
            get { return box.Value; }
            set { box.Value = Fit(value); }
        }

        public object EditValue
        {
            get { return box.Value; }
            set { Value = value == null || value is DBNull ? 0m : Convert.ToDecimal(value, CultureInfo.InvariantCulture); }
        }

        protected override Size DefaultSize
        {
            get { return new Size(100, 20); }
        }

        protected override void SetBoundsCore(int x, int y, int width, int height, BoundsSpecified specified)
        {
            // The box is as high as its font needs, like a NumericUpDown.
            base.SetBoundsCore(x, y, width, box.PreferredHeight, specified);
        }

        protected override void OnGotFocus(EventArgs e)
        {
            base.OnGotFocus(e);
            box.Focus();
        }

        private void ApplyProperties()
        {
            applying = true;
            try
            {
                decimal old = box.Value;
                box.DecimalPlaces = DecimalPlaces();
                box.Minimum = -NoLimit;
                box.Maximum = NoLimit;
                box.Value = Fit(old);
                if (HasLimits())
                {
                    box.Minimum = properties.MinValue;
                    box.Maximum = properties.MaxValue;
                }
                if (box.Value != old) RaiseChanged();
            }
            finally
            {
                applying = false;
            }
        }

        private bool HasLimits()
        {
            return (properties.MinValue != 0m || properties.MaxValue != 0m) && properties.MinValue <= properties.MaxValue;
        }

        private int DecimalPlaces()
        {
            string mask = properties.Mask.EditMask;
            int places;
            if (!string.IsNullOrEmpty(mask) && (mask[0] == 'N' || mask[0] == 'n')
                && int.TryParse(mask.Substring(1), NumberStyles.None, CultureInfo.InvariantCulture, out places))
            {
                return Math.Min(places, 10);
            }
            return properties.IsFloatValue ? 2 : 0;
        }

        // Clamps to the limits and, for whole-number editors, rounds.
        private decimal Fit(decimal value)
        {
            if (!properties.IsFloatValue) value = Math.Round(value, MidpointRounding.AwayFromZero);
            decimal min = HasLimits() ? properties.MinValue : -NoLimit;
            decimal max = HasLimits() ? properties.MaxValue : NoLimit;
            if (value < min) value = min;
            if (value > max) value = max;
            return value;
        }

        private void BoxValueChanged(object sender, EventArgs e)
        {
            if (!applying) RaiseChanged();
        }

        private void RaiseChanged()
        {
            if (ValueChanged != null) ValueChanged(this, EventArgs.Empty);
            if (EditValueChanged != null) EditValueChanged(this, EventArgs.Empty);
        }
    }
}
