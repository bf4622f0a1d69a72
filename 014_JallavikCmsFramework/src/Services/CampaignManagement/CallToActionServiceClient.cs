#region Using

using System.Collections.Generic;
using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.CampaignManagement;
using Jallavik.Cms.Instrumentation;
using Microsoft.Practices.Unity;

#endregion //Using

namespace Jallavik.Cms.Framework.Services.CampaignManagement
{
    /// <summary>
    ///     CallToActionServiceClient Class
    /// </summary>
    public class CallToActionServiceClient: ServiceClient<ICallToActionManager>, ICallToActionManager
    {
        #region Constructors

        /// <summary>
        ///     The default constructor.
        /// </summary>
        [InjectionConstructor]
        public CallToActionServiceClient() : base("CallToActionService.svc")
        {
        }

        /// <summary>
        ///     The parameterized constructor.
        /// </summary>
        public CallToActionServiceClient(string authenticationToken) : base("CallToActionService.svc", authenticationToken)
        {
        }

        #endregion // Constructors

        #region Public Methods

        /// <summary>
        /// Adds a Call To Action button and copies the Id assigned by the service back to the passed object.
        /// </summary>
        /// <param name="ctaData">CallToActionData object</param>
        /// <returns>CallToActionData object</returns>
        public CallToActionData Add(CallToActionData ctaData)
        {
            // The service hands back its own copy, so the Id it assigns is copied onto the
            // caller's object; without that, the caller's instance would still carry its
            // pre-insert Id.
            try
            {
                // If the service throws, nothing is copied to ctaData and the finally block still
                // closes the connection.
                var cloneData = ServiceInstance.Add(ctaData);
                ctaData.Id = cloneData.Id;

                return cloneData;
            }
            finally
            {
                // Every method in this class closes the service connection once the call ends, so
                // no connection is reused between calls on this client.
                CloseService();
            }
        }

        /// <summary>
        /// When the Call To Action is updated to the CMS
        /// </summary>
        /// <param name="ctaData">CallToActionData object</param>
        /// <returns>CallToActionData object</returns>
        public CallToActionData Update(CallToActionData ctaData)
        {            
            try
            {
                return ServiceInstance.Update(ctaData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// When the Call To Action button is inserted or updated to the CMS
        /// </summary>
        /// <param name="ctaData">CallToActionData object</param>
        /// <returns>CallToActionData object</returns>
        public CallToActionData Save(CallToActionData ctaData)
        {
            try
            {
                return ServiceInstance.Save(ctaData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Deletes a Call To Action button
        /// </summary>
        /// <param name="ctaId">id of the Call To Action button to be deleted</param>
        public void Delete(long ctaId)
        {
            try
            {
                ServiceInstance.Delete(ctaId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Gets the Call To Action buttons and the data associated with each button.
        /// </summary>
        /// <param name="id">The Call to Action Data Id</param>
        /// <returns>CallToActionData object</returns>
        public CallToActionData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Gets Call To Action buttons based upon a defined criteria.
        /// </summary>
        /// <param name="callToActionCriteria">criteria used to restrict what buttons to return</param>
        /// <returns>List of &lt;CallToActionData></returns>
        public List<CallToActionData> GetList(CallToActionCriteria callToActionCriteria)
        {
            try
            {
                // The local copy exists because the ref call may replace the reference, and the
                // caller's criteria object must stay the one the caller passed in.
                var localCriteria = callToActionCriteria;
                var returnValue = this.ServiceInstance.GetListRef(ref localCriteria);
                // Only TotalRecords is copied back from the criteria the service returns by ref;
                // any other change the service makes to the criteria is not seen by the caller.
                // The line reads callToActionCriteria.PagingInfo, so that criteria and its
                // PagingInfo must not be null.
                callToActionCriteria.PagingInfo.TotalRecords = localCriteria.PagingInfo.TotalRecords;
                
                return returnValue;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// The explicit ref form sends the call through GetList, so the service is called with its
        /// own ref criteria. Any reference swap by the service stays inside GetList, and the caller
        /// sees only the copied TotalRecords.
        /// </summary>
        List<CallToActionData> ICallToActionManager.GetListRef(ref CallToActionCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Get all the CallToActionData Information by LandingPageId
        /// </summary>
        public List<CallToActionData> GetAllAssociatedCTAByLandingPageId(long landingPageId)
        {
            try
            {
                return ServiceInstance.GetAllAssociatedCTAByLandingPageId(landingPageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Gets the Call To Action Embed code. The embed iframe for the Call to Action button based on its Id.
        /// </summary>
        /// <param name="id">Id of the Call to Action Button</param>
        /// <returns>the embed code based on its Id.</returns>
        public string GetEmbedCode(long id)
        {
            try
            {
                return ServiceInstance.GetEmbedCode(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Gets the Call To Action Embed code.
        /// The embed iframe for the Call to Action button with a custom campaign based on itsLandingPageId, AssociatedCTAId and ctaVersion.
        /// </summary>
        /// <param name="customCampaignData">CustomCampaignData object. The custom campaign data encompasses a landingPageId, associatedCTAId and ctaVersion.</param>
        /// <returns>the embed code based on its LandingPageId, AssociatedCTAId and ctaVersion.</returns>
        public string GetEmbedCode(CustomCampaignData customCampaignData)
        {
            try
            {
                return ServiceInstance.GetEmbedCode(customCampaignData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Gets the Call To Action Raw Html 
        /// </summary>
        /// <param name="id">Id of the Call To Action button</param>
        /// <param name="lang">The language to display the Call To Action button</param>
        /// <param name="preview">Is to preview the Call To Action button</param>
        /// <param name="ctaVersion">The ctaVersion to display the Call To Action button</param>
        /// <param name="customCampaignData">The custom campagins data</param>
        /// <returns>the RawHtml of the Call To Action button</returns>
        public string GetRawHtml(long id, 
            string lang = null, 
            bool preview = false, 
            CTAVersion ctaVersion = CTAVersion.Latest, 
            CustomCampaignData customCampaignData = null)
        {
            try
            {
                // The optional defaults (no language, no preview, latest version, no custom
                // campaign) are passed on unchanged, so the service decides what each default
                // means.
                return ServiceInstance.GetRawHtml(id, lang, preview, ctaVersion, customCampaignData);
            }
            finally
            {
                CloseService();
            }
        }

        #endregion //Public Methods

        #region ICmsObject

        /// <summary>
        /// The explicit interface property reads and writes the base RequestInformation, so a value
        /// set through ICmsObject is the one used for later service calls.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return this.RequestInformation;
            }
            set
            {
                this.RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
