using Jallavik.Cms.Common;
using System;
using Jallavik.Cms;


namespace Jallavik.Cms.Flag
{
	/// <summary>
    /// Criteria class for searching and sorting flag definitions
    /// </summary>
    [Serializable()]
    public class FlagDefinitionCriteria : Criteria<FlagDefinitionProperty>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public FlagDefinitionCriteria() : base() { }

        /// <summary>
        /// Constructor which takes parameters to order by
        /// </summary>
        /// <param name="orderByField">Order by field</param>
        /// <param name="orderByDirection">OrderBy Direction</param>
        public FlagDefinitionCriteria(FlagDefinitionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base (orderByField, orderByDirection) { }
    }
}
