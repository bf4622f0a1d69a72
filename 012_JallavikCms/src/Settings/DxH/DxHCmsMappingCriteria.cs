/*
 * Search and sort criteria for DxH CMS mapping records, keyed by DxhCmsObjectMapProperty. The
 * second constructor passes the order-by field and direction to the base Criteria constructor, and
 * the first leaves the base defaults.
 */
using System;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Settings.DxH
{
    [Serializable]
    [DataContract]
    public class DxHCmsMappingCriteria : Criteria<DxhCmsObjectMapProperty>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DxHCmsMappingCriteria() : base () { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="orderByField">Order by field</param>
        /// <param name="orderByDirection">OrderBy Direction</param>
        public DxHCmsMappingCriteria(DxhCmsObjectMapProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base (orderByField, orderByDirection) { }
    }
}
