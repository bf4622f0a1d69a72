namespace Jallavik.Cms.Framework.Search
{
    /// <summary>
    /// Logical operations to apply to the child criteria.
    /// </summary>
    public enum LogicalOperation
    {
        /// <summary>
        /// Combines child criteria with an AND operation.
        /// </summary>
        And,

        /// <summary>
        /// Combines child criteria with an OR operation.
        /// </summary>
        Or
    }
}
