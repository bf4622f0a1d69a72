namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Browsers and browser versions that registered content can target.
    /// </summary>
    public enum BrowserTarget
    {
        All,
        AllFF,
        LessThanEqualToFF3_1,
        AllIE,
        /// <summary>
        /// IE9 and LessThanEqualToIE9 match no case in IsBrowserTarget, so they never match.
        /// </summary>
        IE9,
        LessThanEqualToIE9,
        IE8,
        LessThanEqualToIE8,
        IE7,
        LessThanEqualToIE7,
        IE6,
        LessThanEqualToIE6,
        Generic = All,
        Current = All
    }
}
