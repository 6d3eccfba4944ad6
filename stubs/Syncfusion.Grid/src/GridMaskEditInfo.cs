// Stand-in for Syncfusion's GridMaskEditInfo (Syncfusion.Grid) and the ClipModes and MaskedUsageMode
// enums (Syncfusion.Tools' masked edit box): a style's mask, held in the style.
namespace Syncfusion.Windows.Forms.Grid
{
    public class GridMaskEditInfo : GridStyleInfoSubObject
    {
        internal GridMaskEditInfo(GridStyleInfo owner) : base(owner, "MaskEdit") {}

        public string Mask { get { return Get("Mask", ""); } set { Set("Mask", value); } }

        public Syncfusion.Windows.Forms.Tools.ClipModes ClipMode { get { return Get("ClipMode", Syncfusion.Windows.Forms.Tools.ClipModes.IncludeLiterals); } set { Set("ClipMode", value); } }

        public Syncfusion.Windows.Forms.Tools.MaskedUsageMode UsageMode { get { return Get("UsageMode", Syncfusion.Windows.Forms.Tools.MaskedUsageMode.None); } set { Set("UsageMode", value); } }
    }
}

namespace Syncfusion.Windows.Forms.Tools
{
    // Whether the text read from a mask keeps its literal characters.
    public enum ClipModes
    {
        IncludeLiterals,
        ExcludeLiterals
    }

    // Numeric: an empty value shows as zero digits.
    public enum MaskedUsageMode
    {
        None,
        Numeric
    }
}
