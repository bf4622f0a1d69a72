/*
 * Exposes a WCF service contract for recommendations. It covers deleting by recommendation or by
 * entry, reading one item or an entry's list for a language and type, and replacing an entry's
 * cross-sell or up-sell set.
 */
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// SessionMode.Allowed lets clients call with or without a session; the known types register
    /// the item, enum, pricing and list types with the serializer so they can cross the wire even
    /// when nested inside other payloads.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(RecommendationItemData))]
    [ServiceKnownType(typeof(EkEnumeration.RecommendationType))]
    [ServiceKnownType(typeof(EkEnumeration.CatalogEntryType))]
    [ServiceKnownType(typeof(PricingData))]
    [ServiceKnownType(typeof(List<long>))]
    public interface IRecommendationManager : ICmsObject
    {
        /// <summary>
        /// Each Action sets the operation's SOAP action to a plain string, so client and service
        /// must use the same strings.
        /// </summary>
        [OperationContract(Action = "Delete")]
        void Delete(long recommendationId);

        [OperationContract(Action = "DeleteByEntry")]
        void DeleteByEntry(long entryId);

        [OperationContract(Action = "GetItem")]
        RecommendationItemData GetItem(long recommendationId);

        [OperationContract(Action = "GetList")]
        List<RecommendationItemData> GetList(long entryId, long entryLanguage,
            EkEnumeration.RecommendationType type);

        [OperationContract(Action = "UpdateCrossSell")]
        void UpdateCrossSell(long entryId, IEnumerable<RecommendationItemData> recommendations);

        [OperationContract(Action = "UpdateUpSell")]
        void UpdateUpSell(long entryId, IEnumerable<RecommendationItemData> recommendations);
    }
}
