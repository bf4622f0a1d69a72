/*
 * Search and sort criteria for DxH user connection records, keyed by DxHUserConnectionProperty.
 * Either constructor defers to Criteria, with the order-by field and direction given or left at
 * base defaults.
 */
using System;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Settings.DxH
{
    /// <summary>
    /// Marked both Serializable and DataContract, so it can pass through binary and data contract
    /// serialization.
    /// </summary>
    [Serializable]
    [DataContract]
    public class DxHUserConnectionCriteria : Criteria<DxHUserConnectionProperty>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DxHUserConnectionCriteria() : base () { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="orderByField">Order by field</param>
        /// <param name="orderByDirection">OrderBy Direction</param>
        public DxHUserConnectionCriteria(DxHUserConnectionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base (orderByField, orderByDirection) { }
    }
}
