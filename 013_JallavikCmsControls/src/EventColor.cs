using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// There are 12 colors.  Every effort was made over several iterations to give each color
    /// an easily identifiable name.  The first color's label is "Auto select", which
    /// entails an algorithm to mathematically choose a color.
    /// </summary>
    public enum EventColor
    {
        /// <summary>
        /// The Description attribute holds a resource key; AutoSelect has none, so it has no label.
        /// </summary>
        [Description("")]
        AutoSelect,
        /// <summary>
        /// The other colors each map to an rsCategory resource key; declaration order sets their
        /// numeric values, so reordering changes them.
        /// </summary>
        [Description("rsCategoryLightBlue")]
        LightBlue,
        [Description("rsCategoryBlue")]
        Blue,
        [Description("rsCategoryRed")]
        Red,
        [Description("rsCategoryGreen")]
        Green,
        [Description("rsCategoryOrange")]
        Orange,
        [Description("rsCategoryPink")]
        Pink,
        [Description("rsCategoryYellow")]
        Yellow,
        [Description("rsCategoryViolet")]
        Violet,
        [Description("rsCategoryDarkRed")]
        DarkRed,
        [Description("rsCategoryDarkGreen")]
        DarkGreen,
        [Description("rsCategoryDarkBlue")]
        DarkBlue
    }
}
