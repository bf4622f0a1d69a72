namespace Jallavik.Cms
{
    public enum TagOrderBy
    {
        /// <summary>
        /// TaggedCount is 0 and the default.
        /// </summary>
        TaggedCount,
        Text,
        /// <summary>
        /// The names the tag list callers use.
        /// </summary>
        Usage = TaggedCount,
        Tag = Text,
        Relevance = TaggedCount
    }
}
