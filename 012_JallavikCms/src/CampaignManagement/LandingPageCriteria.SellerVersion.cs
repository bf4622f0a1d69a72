/*
 * Typed query criteria for landing pages. The constructors forward to
 * Criteria<LandingPageProperty>, and each filter keeps its property as an object in the base
 * filter.
 */
#region Using Directives

using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    public partial class LandingPageCriteria : Criteria<LandingPageProperty>
    {
        public LandingPageCriteria()
            : base() { }
        public LandingPageCriteria(LandingPageProperty orderByField)
            : base(orderByField) { }

        public LandingPageCriteria(LandingPageProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }

        /// <summary>
        /// Declared new, so it applies only through a LandingPageCriteria reference. It returns the
        /// same criteria, so calls can be chained, each adding one filter.
        /// </summary>
        public new LandingPageCriteria AddFilter(LandingPageProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            this.filters.Add(new LandingPageCriteriaFilter(field, filterOperator, value));
            return this;
        }
    }

    public partial class LandingPageCriteriaFilter : CriteriaFilter
    {
        public LandingPageCriteriaFilter()
            : base() { }
        public LandingPageCriteriaFilter(LandingPageProperty field, CriteriaFilterOperator filterOperator, object value)
            : base((object)field, filterOperator, value) { }
    }
}
