namespace Jallavik.Cms.Contracts.ContentWorkflow
{
    using System;
    using System.Runtime.Serialization;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;

    /// <summary>
    /// Criteria for querying content workflow definitions.
    /// </summary>
    [DataContract]
    [Serializable]
    public class ContentWorkflowDefinitionCriteria : Criteria<ContentWorkflowDefinitionProperty>
    {
        /// <summary>
        /// Default constructor.
        /// </summary>
        public ContentWorkflowDefinitionCriteria()
        {
        }

        /// <summary>
        /// Constructor that allows the caller to specify the sort field and sort direction.
        /// </summary>
        /// <param name="orderByField">The property to sort by.</param>
        /// <param name="orderByDirection">The sort direction.</param>
        public ContentWorkflowDefinitionCriteria(ContentWorkflowDefinitionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
        }
    }
}
