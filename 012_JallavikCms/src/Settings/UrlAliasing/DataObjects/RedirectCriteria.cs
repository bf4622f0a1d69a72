/*
 * Query criteria for redirect records, typed by RedirectProperty. Both constructors pass straight
 * to the Criteria base; the second also sets the order-by field and direction.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class RedirectCriteria : Criteria<RedirectProperty>
    {
        #region ctor
        public RedirectCriteria() : base() { }
        public RedirectCriteria(RedirectProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
        #endregion 
    }
}
