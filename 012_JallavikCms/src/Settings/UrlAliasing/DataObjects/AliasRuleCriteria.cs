/*
 * Query criteria for alias rule records, typed by AliasRuleProperty. Both constructors pass
 * straight to the Criteria base; the second also sets the order-by field and direction.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class AliasRuleCriteria : Criteria<AliasRuleProperty>
    {
        #region ctor
        public AliasRuleCriteria(): base() { }
        public AliasRuleCriteria(AliasRuleProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
        #endregion ctor
    }
}
