namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms;
    using Jallavik.Cms.Organization;

    /// <summary>
    /// Taxonomy Data Extensions and Methods
    /// </summary>
    public static class TaxonomyDataExtenstionMethods
    {
        /// <summary>
        /// Accept method for visit
        /// </summary>
        /// <param name="taxonomyData"> <see cref="ITaxonomyDataVisitor"/> type </param>
        /// <param name="visitor"> the <see cref="ITaxonomyDataVisitor"/> type </param>
        public static void Accept(this TaxonomyData taxonomyData, ITaxonomyDataVisitor visitor)
        {
            // A null taxonomy is skipped without calling the visitor.
            if (taxonomyData != null)
            {
                // The dynamic cast picks the Visit overload matching the run-time type, so derived
                // taxonomy types such as TaxonomyDataPageNode can get their own handling.
                visitor.Visit(taxonomyData as dynamic);
            }
        }

        /// <summary>
        /// Accept method for visit
        /// </summary>
        /// <param name="taxonomyItemData"> <see cref="ITaxonomyDataVisitor"/> type </param>
        /// <param name="visitor"> the <see cref="ITaxonomyDataVisitor"/> type </param>
        public static void Accept(this TaxonomyItemData taxonomyItemData, ITaxonomyDataVisitor visitor)
        {
            // Null items are ignored, the same as for taxonomy data.
            if (taxonomyItemData != null)
            {
                // The overload is chosen at run time from the item's actual type rather than the
                // declared TaxonomyItemData.
                visitor.Visit(taxonomyItemData as dynamic);
            }
        }
    }
}
