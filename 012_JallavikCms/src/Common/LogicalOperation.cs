namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Logical operations to be used in a criteria. 
    /// </summary>
    public enum LogicalOperation
    {
        /// <summary>
        /// And - requires that all conditions are true to return a result.
        /// </summary>
        And,

        /// <summary>
        /// Or - requires that at least one condition is true to return a result.
        /// </summary>
        Or
    }
}
