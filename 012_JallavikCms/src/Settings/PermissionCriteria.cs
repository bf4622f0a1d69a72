/*
 * Query criteria for permission records, typed by PermissionProperty. Both constructors pass
 * straight to the Criteria base; the second also sets the order-by field and direction.
 */
using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings
{
    [Serializable]
    [DataContract]
    public class PermissionCriteria :Criteria<PermissionProperty>
    {
        #region ctor

        public PermissionCriteria() : base() { }

        public PermissionCriteria(PermissionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }

        #endregion ctor
    }
}
