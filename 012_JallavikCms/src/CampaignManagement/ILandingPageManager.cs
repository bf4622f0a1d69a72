/*
 * A WCF service contract for landing pages. Besides add, update, save, read, delete and list, it
 * offers cloning, a base-object update, manifests, social channels and the campaign management
 * settings. The known types let form templates, result pages, social channels and settings travel
 * inside messages.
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
    [ServiceKnownType(typeof(LandingPageCriteria))]
    [ServiceKnownType(typeof(LandingPageData))]
    [ServiceKnownType(typeof(CustomCampaignData))]
    [ServiceKnownType(typeof(CampaignManagementSettingsData))]
    [ServiceKnownType(typeof(SocialChannels))]
    [ServiceKnownType(typeof(FormTemplateData))]
    [ServiceKnownType(typeof(ResultLandingPageData))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface ILandingPageManager : ICmsObject {
        #region Seller
        [OperationContract(Action = "Add", Name = "Add")]
        LandingPageData Add(LandingPageData landingPageData);
        [OperationContract(Action = "Update", Name = "Update")]
        LandingPageData Update(LandingPageData landingPageData);
        /// <summary>
        /// A separate operation from Update with the same signature, taking and returning
        /// LandingPageData.
        /// </summary>
        [OperationContract(Action = "UpdateBaseObject", Name = "UpdateBaseObject")]
        LandingPageData UpdateBaseObject(LandingPageData landingPageData);
        [OperationContract(Action = "Save", Name = "Save")]
        LandingPageData Save(LandingPageData landingPageData);
        /// <summary>
        /// Takes only the id of the page to clone and returns a LandingPageData.
        /// </summary>
        [OperationContract(Action = "Clone", Name = "Clone")]
        LandingPageData Clone(long landingPageId);
        [OperationContract(Action = "GetItem", Name = "GetItem")]
        LandingPageData GetItem(long id);
        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long id);
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<LandingPageData> GetList(LandingPageCriteria landingPageCriteria);
        /// <summary>
        /// Published as GetListInternal; the ref criteria bring back whatever the service writes
        /// into them.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<LandingPageData> GetListRef(ref LandingPageCriteria criteria);
        /// <summary>
        /// Takes no argument and returns a list of ManifestData.
        /// </summary>
        [OperationContract(Action = "GetManifestList", Name = "GetManifestList")]
        List<ManifestData> GetManifestList();
        #endregion Seller

        [OperationContract(Action = "GetAllSocialChannelsList", Name = "GetAllSocialChannelsList")]
        List<SocialChannelData> GetAllSocialChannelsList();
        /// <summary>
        /// Returns only the channels of one landing page, whereas GetAllSocialChannelsList above
        /// takes no id.
        /// </summary>
        [OperationContract(Action = "GetSocialChannelsByLandingPageId", Name = "GetSocialChannelsByLandingPageId")]
        List<SocialChannelData> GetSocialChannelsByLandingPageId(long landingPageId);
        /// <summary>
        /// Returns the campaign management settings as a single object; a CloudDashboardSettings is
        /// built from one of these.
        /// </summary>
        [OperationContract(Action = "GetCampaignManagementSettings", Name = "GetCampaignManagementSettings")]
        CampaignManagementSettingsData GetCampaignManagementSettings();
    }
}
