/*
 * Sort criteria over FormSubmittedProperty on the Criteria base: by default DateSubmitted
 * ascending, otherwise the given field and direction are passed to the base unchanged.
 */
namespace Jallavik.Cms.Common
{
    using System;

    [Serializable]
    public class FormSubmittedCriteria : Criteria<FormSubmittedProperty>
    {
        #region Constructors

        public FormSubmittedCriteria() : base(FormSubmittedProperty.DateSubmitted, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        public FormSubmittedCriteria(FormSubmittedProperty orderBy, EkEnumeration.OrderByDirection orderDirection) : base(orderBy, orderDirection) { }

        #endregion
    }
}
