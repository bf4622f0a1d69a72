namespace Jallavik.Cms.WebSearch
{
    /// <summary>
    /// The legacy search's query syntax: the comparison operators a property condition of the
    /// advanced search may hold (e.g. "size>=10K"), the two-character ones first so they are found
    /// before their first character.
    /// </summary>
    public static class Query
    {
        public static readonly string[] operators = { ">=", "<=", "<>", ">", "<", "=" };
    }
}
