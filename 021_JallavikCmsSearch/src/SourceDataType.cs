namespace Jallavik.Cms.Search
{
    /// <summary>
    /// Defines where the content was sourced.
    /// </summary>
    public enum SourceDataType
    {
        /// <summary>
        /// Default value.
        /// </summary>
        None = 0,

        /// <summary>
        /// Rows stored in the Jallavik CMS database.
        /// </summary>
        Cms = 1,

        /// <summary>
        /// Files stored in the shared web root/uploads.
        /// </summary>
        File = 2,

        /// <summary>
        /// Web pages, generic or specific, indexed by crawl.
        /// </summary>
        Web = 4,

        /// <summary>
        /// Other rows stored in the Jallavik CMS database.
        /// </summary>
        Other = 8
    }
}
