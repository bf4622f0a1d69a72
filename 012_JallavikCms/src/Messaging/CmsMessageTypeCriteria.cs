namespace Jallavik.Cms.Messaging
{
    using System;
    using System.Runtime.Serialization;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Criteria object for querying message types.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CmsMessageTypeCriteria : Criteria<CmsMessageTypeProperty>
    {
        /// <summary>
        /// Initializes a new instance of the CmsMessageTypeCriteria class.
        /// </summary>
        public CmsMessageTypeCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the CmsMessageTypeCriteria class.
        /// </summary>
        /// <param name="orderByField">The field to order the results by.</param>
        /// <param name="orderByDirection">The direction to order the results by.</param>
        public CmsMessageTypeCriteria(CmsMessageTypeProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
