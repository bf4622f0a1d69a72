/*
 * Query criteria for DxH connection records, typed by DxHConnectionProperty. Both constructors
 * pass straight to the Criteria base; the second also sets the order-by field and direction.
 */
using System;
using System.Runtime.Serialization;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.DxH
{
    [Serializable]
    [DataContract]
    public class DxHConnectionCriteria : Criteria<DxHConnectionProperty>
    {
        #region ctor
        public DxHConnectionCriteria()
            : base() { }
        public DxHConnectionCriteria(DxHConnectionProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection) { }
        #endregion
    }
}
