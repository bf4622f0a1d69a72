/*
 * Query criteria for alias records, typed by AliasProperty. Both constructors pass straight to the
 * Criteria base; the second also sets the order-by field and direction.
 */
using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    [DataContract]
    public class AliasCriteria :Criteria<AliasProperty>
    {
        #region ctor

        public AliasCriteria() : base() { }

        public AliasCriteria(AliasProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }

        #endregion ctor
    }
}
