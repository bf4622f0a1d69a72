namespace Jallavik.Cms.Analytics.Providers
{
    /// <summary>
    /// Defines the types of segments.
    /// </summary>
    public enum SegmentType
    {
        /// <summary>
        /// Values follow declaration order starting at zero, so insert new members only at the end.
        /// </summary>
        Default,
        Custom,
        CMS,

        // The names the analytics providers of part 005 give these values.
        Product = Default,
        BuiltIn = Default,
        ProfileSegment = Custom,
        Dynamic = CMS,
    }
}
