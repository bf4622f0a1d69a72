using Jallavik.Cms.Common;
using System;


namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Class to represet search criteria for the ThumbnailDefault plugins.
    /// </summary>
    [Serializable]
    public class ThumbnailDefaultCriteria : Jallavik.Cms.Common.Criteria<ThumbnailDefaultProperty>
    {
        public ThumbnailDefaultCriteria() : base() { }
                
        public ThumbnailDefaultCriteria(ThumbnailDefaultProperty orderByField, Jallavik.Cms.Common.EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }
}
