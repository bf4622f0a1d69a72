/*
 * A search criteria rule that, when a highlighted summary is among the requested return
 * properties, also requests the title, adding it only if it is not there already.
 */
#region

using System;
using System.Linq;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;

#endregion

namespace Jallavik.Cms.BusinessObjects.Search.Cms.Rules.Criteria
{
    public class ContentTitleCriteriaRule : ISearchCriteriaRule
    {
        #region ISearchCriteriaRule Members

        public void Process(SearchCriteria criteria)
        {
            if ((criteria.ReturnProperties.Contains(SearchContentProperty.HighlightedSummary)) && (!criteria.ReturnProperties.Contains(SearchContentProperty.Title)))
            {
                criteria.ReturnProperties.Add(SearchContentProperty.Title);
            }
        }

        #endregion
    }
}
