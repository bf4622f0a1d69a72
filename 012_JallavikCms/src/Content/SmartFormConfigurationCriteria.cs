namespace Jallavik.Cms.Content
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Used for filtering smart form configurations by the properties specified by SmartFormConfigurationProperty, using criteria of the filter types specified.
    /// </summary>
    [DataContract]
    [Serializable]
    public class SmartFormConfigurationCriteria : Criteria<SmartFormConfigurationProperty>
    {
        /// <summary>
        /// Empty constructor. Ordering is left to the base defaults.
        /// </summary>
        public SmartFormConfigurationCriteria()
        {
        }

        public SmartFormConfigurationCriteria(SmartFormConfigurationProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {
        }
    }
}
