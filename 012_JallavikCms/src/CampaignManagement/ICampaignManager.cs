/*
 * A WCF service contract for campaigns: it adds, updates, saves, reads, deletes and lists them.
 * The known types cover the parts a campaign carries, such as landing pages, calls to action,
 * social channels, products and additional properties, so these can travel inside a CampaignData.
 */
#region Using Directives

using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.CampaignManagement;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Defines a set of methods for accessing Jallavik Collection API methods.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CampaignCriteria))]
    [ServiceKnownType(typeof(CampaignData))]
    [ServiceKnownType(typeof(LandingPageData))]
    [ServiceKnownType(typeof(CallToActionData))]
    [ServiceKnownType(typeof(SocialChannelData))]
    [ServiceKnownType(typeof(CampaignProductData))]
    [ServiceKnownType(typeof(CampaignAdditionalPropertyData))]
    [ServiceKnownType(typeof(List<Jallavik.Cms.Common.ClippedContentData>))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    [ServiceKnownType(typeof(List<ContentAlias>))]
    [ServiceKnownType(typeof(CloudDashboardSettings))]
    public partial interface ICampaignManager : ICmsObject {
        #region Seller
        /// <summary>
        /// preserveDates defaults to false for callers that leave it out, and the same holds for
        /// Update.
        /// </summary>
        [OperationContract(Action = "Add", Name = "Add")]
        CampaignData Add(CampaignData campaignData, bool preserveDates = false);
        [OperationContract(Action = "Update", Name = "Update")]
        CampaignData Update(CampaignData campaignData, bool preserveDates = false);
        [OperationContract(Action = "Save", Name = "Save")]
        CampaignData Save(CampaignData campaignData);
        /// <summary>
        /// locale is nullable and defaults to null, so a call that passes only the id sends no
        /// locale.
        /// </summary>
        [OperationContract(Action = "GetItem", Name = "GetItem")]
        CampaignData GetItem(long id, int? locale = null);
        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long id);
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<CampaignData> GetList(CampaignCriteria campaignCriteria);
        /// <summary>
        /// Published as GetListInternal; the ref criteria bring back whatever the service changes
        /// in them.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<CampaignData> GetListRef(ref CampaignCriteria criteria);
        #endregion // seller
    }
}
