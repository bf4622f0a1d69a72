namespace Jallavik.Cms
{
    public enum TagOrderBy
    {
        /// <summary>
        /// TaggedCount is 0 and the default.
        /// </summary>
        TaggedCount,
        Text
    }
}
