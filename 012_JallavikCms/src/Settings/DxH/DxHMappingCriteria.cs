using System;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Settings.DxH
{
	/// <summary>
    /// Criteria for Dynamics to Core mapping POCOs
    /// </summary>
    [Serializable]
    [DataContract]
    public class DxHMappingCriteria : Criteria<DxhObjectMapProperty>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public DxHMappingCriteria() : base () { }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="orderByField">Order by field</param>
        /// <param name="orderByDirection">OrderBy Direction</param>
        public DxHMappingCriteria(DxhObjectMapProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base (orderByField, orderByDirection) { }
    }
}
