namespace Jallavik.Cms.Framework.Search.Criteria
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Framework.Search;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Object that defines the criteria used to retrieve products based on
    /// the values of product properties.
    /// </summary>
    [Serializable]
    public class SearchServerProductCriteria : SearchCriteria<string>
    {
        /// <summary>
        /// Uses the same default fields as content criteria.
        /// </summary>
        public override List<string> GetDefaultReturnProperties()
        {
            return SearchPropertyMapper.GetProductProperties();
        }
    }
}
