/*
 * Query criteria for locale records, typed by LocaleProperty. The parameterless constructor uses
 * the base defaults, and the other passes the order-by field and direction to the Criteria base.
 */
using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Localization
{
    [Serializable]
    [DataContract]
    public class LocaleCriteria: Criteria<LocaleProperty>
    {
        #region ctor

        public LocaleCriteria(): base() { }
        public LocaleCriteria(LocaleProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
          : base(orderByField, orderByDirection)
        {
            
        }
        #endregion ctor
    }
}
