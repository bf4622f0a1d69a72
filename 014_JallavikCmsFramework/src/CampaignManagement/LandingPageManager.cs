using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts.CampaignManagement;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.CampaignManagement
{
    /// <summary>
    /// Provides methods for managing landing pages.
    /// </summary>
    public class LandingPageManager : CmsApi<LandingPageManager>
    {
        /// <summary>
        /// The field is set the first time LandingPageService is read and kept for the life of this
        /// manager.
        /// </summary>
        private ILandingPageManager _landingPageService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public LandingPageManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public LandingPageManager(ApiAccessMode mode) : base(mode) { }


        /// <summary>
        /// The <see cref="Jallavik.Cms.CampaignManagement.ILandingPageManager"/> object used by this manager.
        /// </summary>
        protected ILandingPageManager LandingPageService
        {
            get
            {
                // This check has no lock, so a manager shared between threads may create the
                // service more than once.
                if (_landingPageService == null)
                {
                    // The service acts under this manager's request information.
                    _landingPageService = ObjectFactory.GetLandingPageManager(this.RequestInformation);
                }
                return _landingPageService;
            }
        }

        /// <summary>
        /// Calls the server method to add the specified landing page.
        ///  <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.Add()</para>
        /// </summary>
        /// <param name="landingPageData">An instance of <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that defines the landing page to create.</param>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that contains the newly added landing page.</returns>
        public LandingPageData Add(LandingPageData landingPageData)
        {
            try
            {
                // The failure is logged and then rethrown, which keeps the original stack trace.
                return LandingPageService.Add(landingPageData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.Update()</para>
        /// </summary>
        /// <param name="landingPageData">An instance of <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that identifies the landing page to update.</param>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that contains the updated landing page.</returns>
        public LandingPageData Update(LandingPageData landingPageData)
        {
            try
            {
                return LandingPageService.Update(landingPageData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to insert or update the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.Save()</para>
        /// </summary>
        /// <param name="landingPageData">An instance of <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that identifies the landing page to update.</param>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that contains the updated or inserted landing page.</returns>
        public LandingPageData Save(LandingPageData landingPageData)
        {
            try
            {
                // Save is given the choice between insert and update; Add and Update each do only
                // one of the two.
                return LandingPageService.Save(landingPageData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to clone the landing specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.Clone()</para>
        /// </summary>
        /// <param name="landingPageId">An integer that identifies the landing page to clone.</param>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that contains the cloned landing page.</returns>
        public LandingPageData Clone(long landingPageId)
        {
            try
            {
                // The copy is made on the server, and the returned object describes the new page,
                // not the source page.
                return LandingPageService.Clone(landingPageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.Delete()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the landing page to delete.</param>
        public void Delete(long id)
        {
            try
            {
                // Whatever the service does with the calls to action or social channels linked to
                // this page is left to the service.
                LandingPageService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetItem()</para>
        /// </summary>
        /// <param name="id">An integer that identifies the landing page to retrieve.</param>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> object that contains the requested landing page.</returns>
        public LandingPageData GetItem(long id)
        {
            try
            {
                // Whatever the service returns for an identifier it does not know is passed on
                // unchanged.
                return LandingPageService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of landing pages that match the specified criteria.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetList()</para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.CampaignManagement.LandingPageCriteria"/> object that defines which landing pages to retrieve.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.CampaignManagement.LandingPageData"/> objects that meet the specified criteria.</returns>
        public List<LandingPageData> GetList(LandingPageCriteria criteria)
        {
            try
            {
                // The criteria are passed through without any change or check.
                return LandingPageService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the list of manifests.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetManifestList()</para>
        /// </summary>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Contracts.CampaignManagement.ManifestData"/> objects.</returns>
        public List<ManifestData> GetManifestList()
        {
            try
            {
                // This takes no argument, so the list returned does not depend on any one landing
                // page.
                return LandingPageService.GetManifestList();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Calls the server method to retrieve all social channels.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetAllSocialChannelsList()</para>
        /// </summary>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.CampaignManagement.SocialChannelData"/> objects.</returns>
        public List<SocialChannelData> GetAllSocialChannelsList()
        {
            try
            {
                // Every social channel is returned; GetSocialChannelsByLandingPageId gives only
                // those of one landing page.
                return LandingPageService.GetAllSocialChannelsList();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve the social channels of the specified landing page.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetSocialChannelsByLandingPageId()</para>
        /// </summary>
        /// <param name="landingPageId">An integer that identifies the landing page.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.CampaignManagement.SocialChannelData"/> objects.</returns>
        public List<SocialChannelData> GetSocialChannelsByLandingPageId(long landingPageId)
        {
            try
            {
                // Only the channels linked to the given landing page are returned.
                return LandingPageService.GetSocialChannelsByLandingPageId(landingPageId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve campaign management settings.
        /// <para>Jallavik.Cms.CampaignManagement.ILandingPageManager.GetCampaignManagementSettings()</para>
        /// </summary>
        /// <returns>An <see cref="Jallavik.Cms.CampaignManagement.CampaignManagementSettingsData"/> object that contains campaign management settings.</returns>
        public CampaignManagementSettingsData GetCampaignManagementSettings()
        {
            try
            {
                // The settings come through the landing page service, even though they apply to
                // campaign management as a whole.
                return LandingPageService.GetCampaignManagementSettings();
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
