#region Using Directives

using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Limits the results returned when using the Jallavik ReportManager class to query the database.
    /// </summary>
    public partial class CTAReportCriteria : Criteria<CTAReportProperty>
    {
        public CTAReportCriteria()
            : base() { }
        public CTAReportCriteria(CTAReportProperty orderByField)
            : base(orderByField)
        { }

        public CTAReportCriteria(CTAReportProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }

        /// <summary>
        /// Makes filters created through the base class CTAReportCriteriaFilter instances.
        /// </summary>
        public override CriteriaFilter CreateNewFilter()
        {
            return new CTAReportCriteriaFilter();
        }
    }

    /// <summary>
    /// Defines a filter by which the results of a Jallavik.Cms.CommonApi.GetReportWorkReport query may be filtered.
    /// </summary>
    public partial class CTAReportCriteriaFilter : CriteriaFilter
    {
        public CTAReportCriteriaFilter()
            : base() { }
        public CTAReportCriteriaFilter(CTAReportProperty field, CriteriaFilterOperator filterOperator, object value)
            : base((object)field, filterOperator, value) { }
        /// <summary>
        /// Casts the stored field back to CTAReportProperty.
        /// </summary>
        public new CTAReportProperty PropertyToCriteriaField
        {
            get { return (CTAReportProperty)this.field; }
        }
    }
}
