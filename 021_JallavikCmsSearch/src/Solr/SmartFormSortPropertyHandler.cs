/*
 * Gives properties in the ContentMetadata category a single_-prefixed sort field of the same type
 * through SearchSolrProperty; every other property goes to the base handler.
 */
using Jallavik.Cms.Search.Expressions;

namespace Jallavik.Cms.Search.Solr
{
    internal class SmartFormSortPropertyHandler : SolrPropertyHandler
    {
        #region Public Methods
        public override PropertyExpression Handle(PropertyExpression property)
        {
            PropertyExpression result = null;

            if (property.Category == PropertyCategory.ContentMetadata)
            {
                result = SearchSolrProperty.CreateSortProperty(property);
            }

            return result
                ?? base.Handle(property);
        }
        #endregion
    }
}
