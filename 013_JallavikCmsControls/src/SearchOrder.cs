namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// Field by which search results are ordered.
    /// </summary>
    public enum SearchOrder
    {
        /// <summary>
        /// Values are explicit and out of declaration order; keep them as they are, since the
        /// numbers matter more than the order.
        /// </summary>
        Title = 2,
        Id = 1,
        DateCreated = 3,
        DateModifed = 0,
        UserID = 6,
        LastEditorLname = 4,
        LastEditorFname = 5
    }
}
