namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;

    /// <summary>
    /// Criteria for querying content workflow instances.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentWorkflowInstanceCriteria : Criteria<ContentWorkflowInstanceProperty>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ContentWorkflowInstanceCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the sort field and sort direction.
        /// </summary>
        /// <param name="orderByField">The property to sort by.</param>
        /// <param name="orderByDirection">The sort direction.</param>
        public ContentWorkflowInstanceCriteria(ContentWorkflowInstanceProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
