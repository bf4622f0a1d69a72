/*
 * Builds typed query criteria for calls to action. The criteria class only forwards its
 * constructors to Criteria<CallToActionProperty>, and its filters store the property as an object
 * and cast it back when read.
 */
#region Using Directives

using Jallavik.Cms.Common;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    public partial class CallToActionCriteria : Criteria<CallToActionProperty>
    {
        public CallToActionCriteria()
            : base() { }
        public CallToActionCriteria(CallToActionProperty orderByField)
            : base(orderByField)
        { }

        public CallToActionCriteria(CallToActionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        { }

        /// <summary>
        /// Declared new, so it runs only through a CallToActionCriteria reference. It returns the
        /// same object, so AddFilter(a, op, x).AddFilter(b, op, y) stacks two filters.
        /// </summary>
        public new CallToActionCriteria AddFilter(CallToActionProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            this.filters.Add(new CallToActionCriteriaFilter(field, filterOperator, value));
            return this;
        }
    }

    public partial class CallToActionCriteriaFilter : CriteriaFilter
    {
        public CallToActionCriteriaFilter()
            : base() { }
        public CallToActionCriteriaFilter(CallToActionProperty field, CriteriaFilterOperator filterOperator, object value)

            : base((object)field, filterOperator, value) { }
        public new CallToActionProperty PropertyToCriteriaField
        {
            get { return (CallToActionProperty)this.field; }
        }
    }
}
