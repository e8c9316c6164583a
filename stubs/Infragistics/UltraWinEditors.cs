// Stands in for Infragistics.Win.UltraWinEditors (UltraNumericEditor over NumericUpDown, UltraTextEditor over TextBox) and UltraWinMaskedEdit (UltraMaskedEdit over MaskedTextBox).
using System;
using System.ComponentModel;
using System.Windows.Forms;

namespace Infragistics.Win.UltraWinEditors
{
    public enum NumericType { Integer, Double }

    /// <summary>A spin box whose Value is an int or a double (NumericType); Nullable lets it be empty (Value null).</summary>
    public class UltraNumericEditor : NumericUpDown, ISupportInitialize
    {
        private NumericType numericType;
        private object minValue, maxValue;
        private string maskInput;

        public UltraNumericEditor()
        {
            base.Minimum = decimal.MinValue;
            base.Maximum = decimal.MaxValue;
        }

        public NumericType NumericType
        {
            get { return numericType; }
            set { numericType = value; ApplyMask(); }
        }

        public bool Nullable { get; set; }
        /// <summary>
        /// In this stub, PromptChar and SpinButtonDisplayStyle are only stored and change nothing
        /// on screen. In Infragistics, the prompt character fills the empty places of the mask and
        /// the style decides when the spin buttons show.
        /// </summary>
        public char PromptChar { get; set; }
        public ButtonDisplayStyle SpinButtonDisplayStyle { get; set; }
        public bool SpinWrap { get; set; }

        public object SpinIncrement
        {
            get { return base.Increment; }
            set { base.Increment = Convert.ToDecimal(value); }
        }

        /// <summary>The input mask: 'n' a digit, '.' the decimal point; its decimals set the shown decimal places.</summary>
        public string MaskInput
        {
            get { return maskInput; }
            set { maskInput = value; ApplyMask(); }
        }

        public object MinValue
        {
            get { return minValue; }
            set { minValue = value; base.Minimum = value == null ? decimal.MinValue : Convert.ToDecimal(value); }
        }

        public object MaxValue
        {
            get { return maxValue; }
            set { maxValue = value; base.Maximum = value == null ? decimal.MaxValue : Convert.ToDecimal(value); }
        }

        private void ApplyMask()
        {
            int dot = maskInput == null ? -1 : maskInput.IndexOf('.');
            DecimalPlaces = dot >= 0 ? maskInput.Length - dot - 1 : numericType == NumericType.Double ? 2 : 0;
        }

        public new object Value
        {
            get
            {
                if (Nullable && Text.Trim().Length == 0) return null;
                return numericType == NumericType.Double ? (object)Convert.ToDouble(base.Value) : Convert.ToInt32(base.Value);
            }
            set
            {
                if (value == null || value == DBNull.Value)
                {
                    base.Value = Math.Max(base.Minimum, Math.Min(base.Maximum, 0));
                    if (Nullable) Text = "";
                    return;
                }
                base.Value = Math.Max(base.Minimum, Math.Min(base.Maximum, Convert.ToDecimal(value)));
                if (Text.Length == 0) UpdateEditText();
            }
        }

        public override void UpButton()
        {
            if (SpinWrap && base.Value + Increment > base.Maximum) base.Value = base.Minimum;
            else base.UpButton();
        }

        public override void DownButton()
        {
            if (SpinWrap && base.Value - Increment < base.Minimum) base.Value = base.Maximum;
            else base.DownButton();
        }

        public void SelectAll() { Select(0, Text.Length); }
    }

    public class UltraTextEditor : TextBox, ISupportInitialize
    {
        /// <summary>The text as the editor's value.</summary>
        public object Value
        {
            get { return Text; }
            set { Text = value?.ToString() ?? ""; }
        }

        void ISupportInitialize.BeginInit() { }
        void ISupportInitialize.EndInit() { }
    }
}

namespace Infragistics.Win.UltraWinMaskedEdit
{
    public enum MaskMode { Raw, IncludeLiterals }
    public enum MaskedEditTabNavigation { NextSection, NextControl }

    public class UltraMaskedEdit : MaskedTextBox
    {
        private MaskMode dataMode;

        /// <summary>The input mask ('9' a digit, other characters literals), as MaskedTextBox's Mask.</summary>
        public string InputMask
        {
            get { return Mask; }
            set { Mask = value; }
        }

        /// <summary>IncludeLiterals keeps the literals in the text read back.</summary>
        public MaskMode DataMode
        {
            get { return dataMode; }
            set { dataMode = value; TextMaskFormat = value == MaskMode.IncludeLiterals ? MaskFormat.IncludeLiterals : MaskFormat.ExcludePromptAndLiterals; }
        }

        /// <summary>
        /// This stub only stores TabNavigation, so Tab always goes to the next control as in
        /// MaskedTextBox. In Infragistics, NextSection moves Tab to the next section of the mask
        /// first.
        /// </summary>
        public MaskedEditTabNavigation TabNavigation { get; set; }
        public DefaultableBoolean UseOsThemes { get; set; }
    }
}
