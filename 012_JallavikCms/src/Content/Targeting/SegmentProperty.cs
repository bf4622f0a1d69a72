namespace Jallavik.Cms.Content.Targeting
{
    /// <summary>
    /// The Segment properties that can be evaluated or sorted against.
    /// </summary>
    public enum SegmentProperty
    {
        /// <summary>
        /// The Segment identifier
        /// </summary>
        Id,

        /// <summary>
        /// The Segment name
        /// </summary>
        Name,

        /// <summary>
        /// Indicates whether the Segment is global
        /// </summary>
        IsGlobal,
        /// <summary>
        /// The segment's rules, stored as JSON.
        /// </summary>
        Data
    }
}
