namespace Jallavik.Cms.Messaging
{
    using System;
    using System.Runtime.Serialization;

    using Jallavik.Cms.Common;

    /// <summary>
    /// Criteria object for querying messages.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CmsMessageCriteria : Criteria<CmsMessageProperty>
    {
        /// <summary>
        /// Initializes a new instance of the CmsMessageCriteria class.
        /// </summary>
        public CmsMessageCriteria()
        {
        }

        /// <summary>
        /// Initializes a new instance of the CmsMessageCriteria class.
        /// </summary>
        /// <param name="orderByField">The field to order the results by.</param>
        /// <param name="orderByDirection">The direction to order the results by.</param>
        public CmsMessageCriteria(CmsMessageProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
