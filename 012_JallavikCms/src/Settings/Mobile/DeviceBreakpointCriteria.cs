using System;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;


namespace Jallavik.Cms.Settings.Mobile
{
    [Serializable()]
    [DataContract]
    public class DeviceBreakpointCriteria : Criteria<DeviceBreakpointProperty>
    {
        /// <summary>
        /// Initializes a new instance of the DeviceBreakpointCriteria class.
        /// </summary>
        public DeviceBreakpointCriteria() : base() 
        {
            // Without arguments the criteria sort breakpoints by Width in ascending order. The
            // other constructor relies on the arguments passed in.
            OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            OrderByField = DeviceBreakpointProperty.Width;
        }

        /// <summary>
        /// Initializes a new instance of the DeviceBreakpointCriteria class.
        /// </summary>
        /// <param name="orderByField">DeviceBreakpointProperty</param>
        /// <param name="orderByDirection">EkEnumeration.OrderByDirection</param>
        public DeviceBreakpointCriteria(DeviceBreakpointProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }


    }
}
