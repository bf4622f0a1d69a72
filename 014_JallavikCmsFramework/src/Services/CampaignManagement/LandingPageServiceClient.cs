namespace Jallavik.Cms.Framework.Services.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of landing pages.
    /// </summary>
    public class LandingPageServiceClient : ServiceClient<ILandingPageManager>, ILandingPageManager
    {
        /// <summary>
        /// Initializes a new instance of the LandingPageService service, which in turn initializes the LandingPageServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public LandingPageServiceClient() : base("LandingPageService.svc") { }

        /// <summary>
        /// Initializes a new instance of the LandingPageService service, which in turn initializes the LandingPageServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public LandingPageServiceClient(string authenticationToken) : base("LandingPageService.svc", authenticationToken) { }

        /// <summary>
        /// Add a landing page.
        /// </summary>
        /// <param name="data">LandingPageData.</param>
        /// <returns>LandingPageData.</returns>
        public LandingPageData Add(LandingPageData data)
        {
            try
            {
                // Each landing page call opens its own channel and closes it in finally.
                return ServiceInstance.Add(data);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a landing page.
        /// </summary>
        /// <param name="landingPageData">LandingPageData.</param>
        /// <returns>LandingPageData.</returns>
        public LandingPageData Update(LandingPageData landingPageData)
        {
            try
            {
                return ServiceInstance.Update(landingPageData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a landing page BaseObject.
        /// </summary>
        /// <param name="landingPageData">LandingPageData.</param>
        /// <returns>LandingPageData.</returns>
        public LandingPageData UpdateBaseObject(LandingPageData landingPageData)
        {
            try
            {
                // This goes to a separate remote operation from Update, so the two are not
                // interchangeable.
                return ServiceInstance.UpdateBaseObject(landingPageData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Save landing page data.
        /// </summary>
        /// <param name="landingPageData">LandingPageData.</param>
        /// <returns>LandingPageData.</returns>
        public LandingPageData Save(LandingPageData landingPageData)
        {
            try
            {
                return ServiceInstance.Save(landingPageData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Clone a specific landing page.
        /// </summary>
        /// <param name="landingPageId">Content Id.</param>
        /// <returns>LandingPageData.</returns>
        public LandingPageData Clone(long landingPageId)
        {
            try
            {
                // Clone returns the new copy made by the service, not the page it was cloned from.
                return ServiceInstance.Clone(landingPageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a landing page.
        /// </summary>
        /// <param name="id">Content Id.</param>
        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific landing page.
        /// </summary>
        /// <param name="id">Content Id.</param>
        /// <returns>A LandingPageData.</returns>
        public LandingPageData GetItem(long id)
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
        /// Return a list of landing pages.
        /// </summary>
        /// <param name="criteria">Criteria.</param>
        /// <returns>List of LandingPageData.</returns>
        public List<LandingPageData> GetList(LandingPageCriteria criteria)
        {
            try
            {
                // The reference is copied because the ref call may swap in the object received
                // back from the service, leaving the caller's own criteria unchanged.
                var requestCriteria = criteria;
                // After this call, requestCriteria holds the criteria returned by the service,
                // including its paging totals.
                var landingPageList = ServiceInstance.GetListRef(ref requestCriteria);
                // The total is copied onto the caller's criteria so that paging works for the
                // caller; a null criteria or PagingInfo throws here, after the remote call has
                // already run.
                criteria.PagingInfo.TotalRecords = requestCriteria.PagingInfo.TotalRecords;
                return landingPageList;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of landing pages.
        /// </summary>
        /// <param name="criteria">Criteria.</param>
        /// <returns>List of LandingPageData.</returns>
        List<LandingPageData> ILandingPageManager.GetListRef(ref LandingPageCriteria criteria)
        {
            // The ref argument is not reassigned; the caller's object still gets the total through
            // the copy made in GetList.
            return GetList(criteria);
        }

        /// <summary>
        /// Return a list of manifests.
        /// </summary>
        /// <returns>A list of ManifestData.</returns>
        public List<ManifestData> GetManifestList()
        {
            try
            {
                return ServiceInstance.GetManifestList();
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get a list of social channels.
        /// </summary>
        /// <returns>A list of social channels.</returns>
        public List<SocialChannelData> GetAllSocialChannelsList()
        {
            try
            {
                return ServiceInstance.GetAllSocialChannelsList();
            }
            catch (Exception e)
            {
                // The exception is logged first and then rethrown with throw;, which keeps the
                // original stack trace.
                EkException.LogException(e);
                throw;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get a list of social channels for a particular landing page.
        /// </summary>
        /// <param name="landingPageId">Landing page Id.</param>
        /// <returns>A list of SocialChannelData.</returns>
        public List<SocialChannelData> GetSocialChannelsByLandingPageId(long landingPageId)
        {
            try
            {
                return ServiceInstance.GetSocialChannelsByLandingPageId(landingPageId);
            }
            catch (Exception e)
            {
                // The failure is logged together with its landing page context and then passed on
                // to the caller unchanged.
                EkException.LogException(e);
                throw;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Get campaign management settings.
        /// </summary>
        /// <returns>A CampaignManagementSettingsData.</returns>
        public CampaignManagementSettingsData GetCampaignManagementSettings()
        {
            try
            {
                return ServiceInstance.GetCampaignManagementSettings();
            }
            catch (Exception e)
            {
                // After logging, the same exception is rethrown, so callers see the service
                // failure itself rather than a wrapper.
                EkException.LogException(e);
                throw;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base request information so every landing page call carries the
            // same token.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
