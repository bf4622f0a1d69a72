/*
 * Form sort criteria on the Criteria base: by default DateCreated ascending, otherwise the given
 * field and direction passed straight through.
 */
namespace Jallavik.Cms.Common
{
    using System;

    [Serializable]
    public class FormCriteria : Criteria<FormProperty>
    {
        #region Constructors

        public FormCriteria() : base(FormProperty.DateCreated, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        public FormCriteria(FormProperty orderBy, EkEnumeration.OrderByDirection orderDirection) : base(orderBy, orderDirection) { }

        #endregion
    }
}
