using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.CampaignManagement;
using System;
using System.Collections.Generic;
using System.Security.Cryptography;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.CampaignManagement
{
    /// <summary>
    /// Provides methods for managing call to actions.
    /// </summary>
    public class CallToActionManager : CmsApi<CallToActionManager>
    {
        /// <summary>
        /// The field is created the first time CallToActionService is read and reused after that.
        /// </summary>
        private ICallToActionManager  _callToActionService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public CallToActionManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public CallToActionManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.CampaignManagement.ICallToActionManager"/> object used by this manager.
        /// </summary>
        protected ICallToActionManager CallToActionService
        {
            get
            {
                // This check has no lock, so threads that share one instance may each create a
                // service.
                if (_callToActionService == null)
                {
                    // The service is built from this manager's request information, so it acts for
                    // the user and site of that request.
                    _callToActionService = ObjectFactory.GetCTA(this.RequestInformation);
                }
                return _callToActionService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified call to action.
        ///  <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.Add()</para>
        /// </summary>
        /// <param name="ctaData">An instance of <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that defines the call to action to create.</param>
        /// <returns>A <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that contains the newly added call to action.</returns>
        public CallToActionData Add(CallToActionData ctaData)
        {
            try
            {
                // The failure is logged and then rethrown with a bare throw, so callers see the
                // original stack trace.
                return CallToActionService.Add(ctaData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.Update()</para>
        /// </summary>
        /// <param name="ctaData">An instance of <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that identifies the call to action to update.</param>
        /// <returns>A <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that contains the updated call to action.</returns>
        public CallToActionData Update(CallToActionData ctaData)
        {
            try
            {
                return CallToActionService.Update(ctaData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to insert or update the specified call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.Save()</para>
        /// </summary>
        /// <param name="ctaData">An instance of <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that identifies the call to action to update.</param>
        /// <returns>A <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that contains the updated or inserted call to action.</returns>
        public CallToActionData Save(CallToActionData ctaData)
        {
            try
            {
                // Save is given the choice between insert and update, so callers do not need to
                // know whether the item exists already; Add and Update each do only one of the
                // two.
                return CallToActionService.Save(ctaData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.Delete()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the call to action to delete.</param>
        public void Delete(long id)
        {
            try
            {
                // Whatever the service does with items that reference this call to action, such as
                // landing pages, is left to the service.
                CallToActionService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the specified call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetItem()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the call to action to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> object that contains the requested call to action.</returns>
        public CallToActionData GetItem(long id)
        {
            try
            {
                // Whatever the service returns for an identifier it does not know is passed on
                // unchanged.
                return CallToActionService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of the call to actions that match the specified criteria.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetList()</para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.CampaignManagement.CallToActionCriteria"/> object that defines the call to actions to return.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> objects that meet the criteria.</returns>
        public List<CallToActionData> GetList(CallToActionCriteria criteria)
        {
            try
            {
                // The criteria are passed through without any change or check.
                return CallToActionService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of associated call to actions of the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetAllAssociatedCTAByLandingPageId()</para>
        /// </summary>
        /// <param name="landingPageId">An integer that identifies the landing page.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.CampaignManagement.CallToActionData"/> objects associated with the landing page.</returns>
        public List<CallToActionData> GetAllAssociatedCTAByLandingPageId(long landingPageId)
        {
            try
            {
                // Only the calls to action linked to this one landing page are returned.
                return CallToActionService.GetAllAssociatedCTAByLandingPageId(landingPageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve embed code of the specified call to actions.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetEmbedCode()</para>
        /// </summary>
        /// <param name="ctaId">An integer that identifies the call to action.</param>
        /// <returns>The embed code.</returns>
        public string GetEmbedCode(long ctaId)
        {
            try
            {
                // The embed code string is returned exactly as the service produced it, with no
                // encoding or change.
                return CallToActionService.GetEmbedCode(ctaId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve embed code of the custom campaign based on the call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetEmbedCode()</para>
        /// </summary>
        /// <param name="customCampaignData">An instance of <see cref="Jallavik.Cms.CampaignManagement.CustomCampaignData"/> object that identifies the custom campaign.</param>
        /// <returns>The embed code.</returns>
        public string GetEmbedCode(CustomCampaignData customCampaignData)
        {
            try
            {
                // This overload builds the code from custom campaign data instead of from a call
                // to action identifier.
                return CallToActionService.GetEmbedCode(customCampaignData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the raw html of the specified call to action.
        /// <para>Jallavik.Cms.CampaignManagement.ICallToActionManager.GetRawHtml()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the call to action.</param>
        /// <param name="lang">The language version of the call to action.</param>
        /// <param name="preview">Indicates if the call to action should be in preview mode. True for preview; False if not.</param>
        /// <param name="ctaVersion">A <see cref="Jallavik.Cms.CampaignManagement.CTAVersion"/> value that defines the current status of a call to action.</param>
        /// <param name="customCampaignData">A <see cref="Jallavik.Cms.CampaignManagement.CustomCampaignData"/> object that contains custom campaign data.</param>
        /// <returns>The raw html of the call to action.</returns>
        public string GetRawHtml(long id, string lang = null, bool preview = false, CTAVersion ctaVersion = CTAVersion.NotSet, CustomCampaignData customCampaignData = null)
        {
            try
            {
                // Every optional argument is passed on as given. A null language or NotSet version
                // leaves the choice to the service; preview defaults to false.
                return CallToActionService.GetRawHtml(id, lang, preview, ctaVersion, customCampaignData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
