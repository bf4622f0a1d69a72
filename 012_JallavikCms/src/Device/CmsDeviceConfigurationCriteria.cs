/*
 * Query criteria for device configuration records, typed by CmsDeviceConfigurationProperty. Both
 * constructors pass straight to the Criteria base; the second also sets the order-by field and
 * direction.
 */
using Jallavik.Cms.Common;
using System;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Device
{
    [Serializable, DataContract]
    public class CmsDeviceConfigurationCriteria : Criteria<CmsDeviceConfigurationProperty>
    {
        #region Constructor
        public CmsDeviceConfigurationCriteria() : base() { }
        public CmsDeviceConfigurationCriteria(CmsDeviceConfigurationProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
        #endregion
    }
}
