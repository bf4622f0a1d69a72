/*
 * Query criteria for replacement-character records, typed by ReplacementCharacterProperty. Both
 * constructors pass straight to the Criteria base; the second also sets the order-by field and
 * direction.
 */
using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class ReplacementCharacterCriteria: Criteria<ReplacementCharacterProperty>
    {
        #region ctor
        public ReplacementCharacterCriteria() : base() { }
        public ReplacementCharacterCriteria(ReplacementCharacterProperty orderByField, EkEnumeration.OrderByDirection orderByDirection)
            : base(orderByField, orderByDirection)
        {}
        #endregion ctor
    }
}
