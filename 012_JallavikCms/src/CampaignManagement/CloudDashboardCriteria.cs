namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Limits the results returned when querying for cloud dashboard.
    /// </summary>
    public partial class CloudDashboardCriteria : Criteria<CloudDashboardProperty>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CloudDashboardCriteria"/> class.
        /// </summary>
        public CloudDashboardCriteria()
            : base() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="CloudDashboardCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Property to order retults by.</param>
        public CloudDashboardCriteria(CloudDashboardProperty orderByField)
            : base(orderByField)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="CloudDashboardCriteria"/> class.
        /// </summary>
        /// <param name="orderByField">Property to order retults by.</param>
        /// <param name="orderByDirection">Sort direction.</param>
        public CloudDashboardCriteria(CloudDashboardProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }

        /// <summary>
        /// Adds a filter to the query.
        /// </summary>
        /// <param name="field">Field to evaluate against.</param>
        /// <param name="filterOperator">Comparison operator for the query.</param>
        /// <param name="value">Value to query for.</param>
        /// <returns>The current instance of the <see cref="CloudDashboardCriteria"/> class.</returns>
        public new CloudDashboardCriteria AddFilter(CloudDashboardProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            // Stores a CloudDashboardCriteriaFilter so the field can be read back typed.
            this.filters.Add(new CloudDashboardCriteriaFilter(field, filterOperator, value));
            return this;
        }
    }

    /// <summary>
    /// Defines a filter by which the results of a Jallavik.Cms.CommonApi.Content.GetItem query may be filtered.
    /// </summary>
    public partial class CloudDashboardCriteriaFilter : CriteriaFilter
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CloudDashboardCriteriaFilter"/> class.
        /// </summary>
        public CloudDashboardCriteriaFilter()
            : base() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="CloudDashboardCriteriaFilter"/> class.
        /// </summary>
        public CloudDashboardCriteriaFilter(CloudDashboardProperty field, CriteriaFilterOperator filterOperator, object value)
            : base((object)field, filterOperator, value) { }

        /// <summary>
        /// Casts the stored field back to CloudDashboardProperty.
        /// </summary>
        public new CloudDashboardProperty PropertyToCriteriaField
        {
            get { return (CloudDashboardProperty)this.field; }
        }
    }
}
