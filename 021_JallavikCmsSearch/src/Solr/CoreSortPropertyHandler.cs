/*
 * Maps sort properties to Solr's exact string fields. String and multi-value string properties in
 * the content, metadata or taxonomy categories become exact_-prefixed fields, and so do Title and
 * Path regardless of their category. Anything else, including non-string properties in those
 * categories, goes to the base handler.
 */
using System.Linq;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search;
using System;

namespace Jallavik.Cms.Search.Solr
{
    internal class CoreSortPropertyHandler : SolrPropertyHandler
    {
        #region Member Variables
        private static readonly PropertyExpression[] sortPropertyExemptions;
        #endregion


        #region Constructors
        static CoreSortPropertyHandler()
        {
            // Title and Path count as sortable here even outside the listed categories; Contains
            // matches them using the equality that the property type defines.
            sortPropertyExemptions = new[] {
                SearchContentProperty.Title,
                SearchContentProperty.Path
            };
        }
        #endregion


        #region Public Methods
        public override PropertyExpression Handle(PropertyExpression property)
        {
            PropertyExpression result = null;

            if (property.Category == PropertyCategory.Content ||
                property.Category == PropertyCategory.Metadata ||
                property.Category == PropertyCategory.Taxonomy ||
                sortPropertyExemptions.Contains(property))
            {
                // A property that passes the category test but is neither kind of string property
                // leaves result null.
                if (property is StringPropertyExpression)
                {
                    result = SearchSolrProperty.CreateExactStringProperty(property as StringPropertyExpression);
                }
                else if (property is StringMultiValuePropertyExpression)
                {
                    result = SearchSolrProperty.CreateExactStringProperty(property as StringMultiValuePropertyExpression);
                }
            }

            // A null result means no rule applied, so the base handler decides.
            return result
                ?? base.Handle(property);
        }
        #endregion
    }
}
