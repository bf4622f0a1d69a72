namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms;

    /// <summary>
    /// Taxonomy Data Page Node Class
    /// </summary>
    internal class TaxonomyDataPageNode : TaxonomyData
    {
        /// <summary>
        /// Gets or sets a value indicating the next page number
        /// </summary>
        internal int NextPageNumber { get; set; }
    }
}
