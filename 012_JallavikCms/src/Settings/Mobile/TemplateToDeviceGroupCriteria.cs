using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;
using Jallavik.Cms;

namespace Jallavik.Cms.Settings.Mobile
{
	/// <summary>
    /// Criteria class for searching and sorting TemplateToDeviceGroup data.
    /// </summary>
    [Serializable()]
    [DataContract]
    public class TemplateToDeviceGroupCriteria : Criteria<TemplateToDeviceGroupProperty>
    {
        /// <summary>
        /// Constructor
        /// </summary>
        public TemplateToDeviceGroupCriteria() : base() { }

        /// <summary>
        /// Constructor which takes parameters to order by.
        /// </summary>
        /// <param name="orderByField">Order by field</param>
        /// <param name="orderByDirection">OrderBy Direction</param>
        public TemplateToDeviceGroupCriteria(TemplateToDeviceGroupProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base (orderByField, orderByDirection) { }
    }
}
