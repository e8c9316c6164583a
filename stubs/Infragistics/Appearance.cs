// Stands in for Infragistics.Win's Appearance (colours, gradient, alignment, font of a control part) and its enums.
using System;
using System.Drawing;

namespace Infragistics.Win
{
    public enum DefaultableBoolean { Default, True, False }
    public enum GradientStyle { Default, Horizontal, Vertical, Elliptical, VerticalBump, ForwardDiagonal }
    public enum GradientAlignment { Default, Element }
    public enum TextTrimming { Default, EllipsisCharacter }
    public enum HAlign { Default, Left, Center, Right }
    /// <summary>
    /// Bottom, which the Infragistics VAlign has, is not among these values.
    /// </summary>
    public enum VAlign { Default, Top, Middle }
    public enum UIElementBorderStyle { Default, Solid, Dotted }
    public enum HeaderStyle { Default, WindowsXPCommand, XPThemed }
    public enum ButtonDisplayStyle { Default, Always }

    public class FontData
    {
        public float SizeInPoints { get; set; }
        public DefaultableBoolean Italic { get; set; }

        internal Font Apply(Font font)
        {
            if (font == null || (SizeInPoints <= 0 && Italic == DefaultableBoolean.Default)) return font;
            var style = Italic == DefaultableBoolean.Default ? font.Style
                : Italic == DefaultableBoolean.True ? font.Style | FontStyle.Italic : font.Style & ~FontStyle.Italic;
            return new Font(font.FontFamily, SizeInPoints > 0 ? SizeInPoints : font.SizeInPoints, style);
        }
    }

    public class Appearance
    {
        private Color backColor;
        /// <summary>Told when BackColor changes, so the control showing this appearance repaints.</summary>
        internal System.Action Changed;

        /// <summary>
        /// Only BackColor raises Changed here, so a control is not repainted when the other
        /// properties change. An Infragistics appearance reports a change of any of its properties.
        /// </summary>
        public Color BackColor { get { return backColor; } set { backColor = value; Changed?.Invoke(); } }
        public Color BackColor2 { get; set; }
        public Color ForeColor { get; set; }
        public Color BorderColor { get; set; }
        public Color BorderColor2 { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public GradientAlignment BackGradientAlignment { get; set; }
        public TextTrimming TextTrimming { get; set; }
        public HAlign TextHAlign { get; set; }
        public VAlign TextVAlign { get; set; }
        public FontData FontData { get; } = new FontData();

        public string TextHAlignAsString
        {
            get { return TextHAlign.ToString(); }
            set { TextHAlign = (HAlign)Enum.Parse(typeof(HAlign), value); }
        }

        public string TextVAlignAsString
        {
            get { return TextVAlign.ToString(); }
            set { TextVAlign = (VAlign)Enum.Parse(typeof(VAlign), value); }
        }

        /// <summary>The WinForms alignment for TextHAlign/TextVAlign, or null where neither is set.</summary>
        internal System.Drawing.ContentAlignment? Alignment
        {
            get
            {
                if (TextHAlign == HAlign.Default && TextVAlign == VAlign.Default) return null;
                int h = TextHAlign == HAlign.Center ? 1 : TextHAlign == HAlign.Right ? 2 : 0;
                int v = TextVAlign == VAlign.Top ? 0 : 1;
                return (System.Drawing.ContentAlignment)(1 << (v * 4 + h));
            }
        }
    }
}
