// Stand-in for the Infragistics Windows Forms controls (not served by any registry): the shared
// appearance types. Appearances are kept as set; the stand-in controls draw with plain Windows Forms.
using System.Drawing;

namespace Infragistics.Win
{
    public enum Alpha { Default, Opaque, Transparent, UseAlphaLevel }
    public enum GradientStyle { None, Vertical, Horizontal, BackwardDiagonal, Rectangular, VerticalBump }
    public enum BackHatchStyle { None, Vertical, Horizontal }
    public enum DefaultableBoolean { Default, True, False }
    public enum HAlign { Default, Left, Center, Right }

    public class Appearance
    {
        public short AlphaLevel { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public Alpha BackColorAlpha { get; set; }
        public Color BackColorDisabled { get; set; }
        public Color BackColorDisabled2 { get; set; }
        public GradientStyle BackGradientStyle { get; set; }
        public BackHatchStyle BackHatchStyle { get; set; }
        public Color BorderColor { get; set; }
        public Color ForeColor { get; set; }
        public Alpha ThemedElementAlpha { get; set; }
        public HAlign TextHAlign { get; set; }
    }
}

namespace Infragistics.Win.Misc
{
    /// <summary>A plain Windows Forms button.</summary>
    public class UltraButton : System.Windows.Forms.Button { }
}
