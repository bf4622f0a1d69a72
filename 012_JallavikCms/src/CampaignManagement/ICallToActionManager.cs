/*
 * A WCF service contract for calls to action: it adds, updates, saves, reads, deletes and lists
 * them, and renders their embed code or raw HTML. The known types let the serializer carry button,
 * image, text-link and custom campaign data inside messages.
 */
#region Using Directives

using System;
using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Contracts.CampaignManagement;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    /// <summary>
    /// Defines a set of methods for accessing Jallavik Collection API methods.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CallToActionCriteria))]
    [ServiceKnownType(typeof(ActionTypeData))]
    [ServiceKnownType(typeof(ButtonCTAData))]
    [ServiceKnownType(typeof(ImageCTAData))]
    [ServiceKnownType(typeof(TextLinkCTAData))]
    [ServiceKnownType(typeof(CustomCampaignData))]
    [ServiceKnownType(typeof(CallToActionData))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface ICallToActionManager : ICmsObject
    {
        [OperationContract(Action = "Add", Name = "Add")]
        CallToActionData Add(CallToActionData ctaData);
        [OperationContract(Action = "Update", Name = "Update")]
        CallToActionData Update(CallToActionData ctaData);
        [OperationContract(Action = "Save", Name = "Save")]
        CallToActionData Save(CallToActionData ctaData);
        [OperationContract(Action = "GetItem", Name = "GetItem")]
        CallToActionData GetItem(long id);
        [OperationContract(Action = "Delete", Name = "Delete")]
        void Delete(long ctaId);
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<CallToActionData> GetList(CallToActionCriteria callToActionCriteria);
        /// <summary>
        /// Published as GetListInternal. The criteria travel by ref, so any changes the service
        /// makes to them reach the caller.
        /// </summary>
        [OperationContract(Action = "GetListInternal", Name = "GetListInternal")]
        List<CallToActionData> GetListRef(ref CallToActionCriteria criteria);
        /// <summary>
        /// Has no OperationContract, so it is not part of the service contract, and only callers
        /// holding the interface in process can reach it.
        /// </summary>
        List<CallToActionData> GetAllAssociatedCTAByLandingPageId(long landingPageId);
        [OperationContract(Action = "GetEmbedCode", Name = "GetEmbedCode")]
        string GetEmbedCode(long ctaId);
        /// <summary>
        /// The name GetEmbedCodeCustom keeps this overload apart from the one that takes an id.
        /// </summary>
        [OperationContract(Action = "GetEmbedCodeCustom", Name = "GetEmbedCodeCustom")]
        string GetEmbedCode(CustomCampaignData customCampaignData);
        /// <summary>
        /// Callers compiled against this interface get no language, no preview and Version1 when
        /// they leave out those arguments.
        /// </summary>
        [OperationContract(Action = "GetRawHtml", Name = "GetRawHtml")]
        string GetRawHtml(long id, string lang = null, bool preview = false, CTAVersion ctaVersion = CTAVersion.Version1, CustomCampaignData customCampaignData = null);
    }
}
