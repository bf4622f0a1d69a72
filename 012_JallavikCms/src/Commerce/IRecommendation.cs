/*
 * Declares the recommendation operations a commerce object offers. They add, change and delete
 * single recommendation items, or delete all of an entry's items. They read items one at a time or
 * as lists for an entry, language and recommendation type, and replace an entry's cross-sell or
 * up-sell set as a whole.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    public interface IRecommendation : ICmsObject
    {
        void Add(RecommendationItemData recommendation);
        void Update(RecommendationItemData recommendation);
        void Delete(long recommendationId);
        void DeleteByEntry(long entryId);
        RecommendationItemData GetItem(long recommendationId);
        List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type);
        /// <summary>
        /// The paging overload takes PagingInfo by reference, so the implementation can write
        /// paging results back into the caller's variable; the overload after it narrows the list
        /// by currency id instead.
        /// </summary>
        List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type, ref PagingInfo paging);
        List<RecommendationItemData> GetList(long entryId, long entryLanguage, EkEnumeration.RecommendationType type, long currencyId);
        void UpdateCrossSell(long entryId, IEnumerable<RecommendationItemData> recommendations);
        void UpdateUpSell(long entryId, IEnumerable<RecommendationItemData> recommendations);
        long GetGroupId(long entryId, EkEnumeration.RecommendationType groupType);
    }
}
