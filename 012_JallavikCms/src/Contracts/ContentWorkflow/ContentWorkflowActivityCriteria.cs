namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;

    /// <summary>
    /// Criteria for querying content workflow activities.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentWorkflowActivityCriteria : Criteria<ContentWorkflowActivityProperty>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ContentWorkflowActivityCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the sort field and sort direction.
        /// </summary>
        /// <param name="orderByField">The property to sort by.</param>
        /// <param name="orderByDirection">The sort direction.</param>
        public ContentWorkflowActivityCriteria(ContentWorkflowActivityProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
