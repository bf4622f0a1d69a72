namespace Jallavik.Cms.CampaignManagement
{
    using Jallavik.Cms.Common;

    /// <summary>
    /// Limits the results returned when using the Jallavik CommonApi class to query the database.
    /// </summary>
    public class ExactTargetCriteria : Criteria<ExactTargetProperty>
    {
        /// <summary>
        /// The constructors pass ordering straight to the base criteria.
        /// </summary>
        public ExactTargetCriteria() : base() { }
        public ExactTargetCriteria(ExactTargetProperty orderByField) : base(orderByField) { }
        public ExactTargetCriteria(ExactTargetProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }

        /// <summary>
        /// Stores an ExactTargetCriteriaFilter so the field can be read back typed; returns this
        /// instance for chaining.
        /// </summary>
        public new ExactTargetCriteria AddFilter(ExactTargetProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            this.filters.Add(new ExactTargetCriteriaFilter(field, filterOperator, value));
            return this;
        }
    }

    /// <summary>
    /// Defines a filter by which the results of a Jallavik.Cms.CommonApi.Content.GetItem query may be filtered.
    /// </summary>
    public class ExactTargetCriteriaFilter : CriteriaFilter
    {
        public ExactTargetCriteriaFilter() : base() { }
        public ExactTargetCriteriaFilter(ExactTargetProperty field, CriteriaFilterOperator filterOperator, object value)
            : base((object)field, filterOperator, value) { }
        /// <summary>
        /// Casts the stored field back to ExactTargetProperty.
        /// </summary>
        public new ExactTargetProperty PropertyToCriteriaField
        {
            get { return (ExactTargetProperty)this.field; }
        }
    }
}
