/*
 * Hooks content lifecycle events to keep landing-page and call-to-action records in step with
 * content. After a page-template content block is published, or plain content whose HTML starts
 * with "<pagedata", it loads the landing page in preview mode. It then starts a background task
 * that captures a screenshot of the page's quick link and saves it back as a base64 string. Before
 * content is deleted, it removes the landing-page and call-to-action data stored under the same
 * id. Managers are built from the current request information when the strategy is constructed;
 * the data-access objects are created lazily from them.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using Cms.CampaignManagement;
    using Cms.Common;
    using DataIO;
    using Extensibility;
    using System;
    using System.Threading.Tasks;
    using System.Web;

    /// <summary>
    /// The campaign management content strategy.
    /// </summary>
    public class CampaignManagementContentStrategy : ContentStrategy
    {
        /// <summary>
        /// Created once per strategy instance, at construction, from whatever request is current
        /// then.
        /// </summary>
        private ILandingPageManager _landingPageManager =
            ObjectFactory.GetLandingPageManager(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
        private ILandingPageDal _landingPageDal;

        /// <summary>
        /// Created on first use from the landing page manager's request information and reused
        /// afterwards.
        /// </summary>
        private ILandingPageDal LandingPageDal
        {
            get
            {
                return this._landingPageDal ?? (this._landingPageDal = new LandingPageDal(this._landingPageManager.RequestInformation));
            }
        }

        private ICallToActionManager _ctActionManagermanager =
            ObjectFactory.GetCTA(
                ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
       
        private ICallToActionDal _dalInstance;

        /// <summary>
        /// Created on first use from the call-to-action manager's request information, like
        /// LandingPageDal.
        /// </summary>
        private ICallToActionDal CallToActionDal
        {
            get
            {
                return this._dalInstance ?? (this._dalInstance = new CallToActionDal(this._ctActionManagermanager.RequestInformation));
            }
        }

        /// <summary>
        /// The on after publish content.
        /// </summary>
        /// <param name="contentData">
        /// The content data.
        /// </param>
        /// <param name="eventArgs">
        /// The event args.
        /// </param>
        public override void OnAfterPublishContent(ContentData contentData, CmsEventArgs eventArgs)
        {           
            // Generating even if subtype is not PT_Template_ContentBlock,
            // Just to avoid condition failure , if Subtype value doesnt matching.
            if (contentData.SubType == Common.EkEnumeration.CMSContentSubtype.PT_Template_ContentBlock ||
                (contentData.SubType == Common.EkEnumeration.CMSContentSubtype.Content && contentData.Html.ToLower().StartsWith("<pagedata")))
            {
                GenerateScreenshot(contentData.Quicklink, contentData.Id);
            }

        }

        public override void OnAfterAddContent(ContentData contentData, CmsEventArgs eventArgs)
        { }

        public override void OnAfterUpdateContent(ContentData contentData, CmsEventArgs eventArgs)
        {
        }

        public override void OnBeforeDeleteContent(long id, CmsEventArgs eventArgs)
        {
            // Runs before the content is removed; both deletes are keyed by the content id.
            LandingPageDal.Delete(id);
            this.CallToActionDal.DeleteCTAData(id);
        }

        private void GenerateScreenshot(string quicklink, long landingPageId)
        {
            // Skips the capture when there is no quick link or the id isn't positive.
            if (!string.IsNullOrEmpty(quicklink) && landingPageId > 0)
            {
                try
                {
                    var landingPageData = GetLandingPageData(landingPageId);
                    if (landingPageData != null && landingPageData.Id > 0)
                    {
                        // The request is read here, on the calling thread, and handed to the task,
                        // because HttpContext.Current is bound to the request thread and may be
                        // null inside the task.
                        HttpRequest request = null; 
                        if (HttpContext.Current != null && HttpContext.Current.Request != null)
                        {
                            request = HttpContext.Current.Request;
                        }
                        // Not awaited; exceptions inside the task are logged by
                        // GenerateScreenShot, not by the catch below.
                        Task.Factory.StartNew(() => GenerateScreenShot(landingPageData, quicklink, request));
                    }
                }
                catch (Exception ex)
                {
                    EkException.LogException(ex);
                }
            }
        }

        private LandingPageData GetLandingPageData(long landingPageId)
        {
            // Sets PreviewMode on the manager's shared request information, so later calls through
            // this manager also run in preview mode.
            this._landingPageManager.RequestInformation.PreviewMode = true;
           return _landingPageManager.GetItem(landingPageId);
        }

        private void GenerateScreenShot(LandingPageData landingPageData, string quickLink,HttpRequest request= null)
        {
            try
            {
                var generator = new ScreenShotGenerator();
                // The quick link is made absolute on the current domain, using the captured
                // request, which may be null.
                var path = Cms.CampaignManagement.Utility.MakeAbsoluteOnCurrentDomain(quickLink, _landingPageManager.RequestInformation, request);
                // The screenshot is stored on the landing page as base64 and written back with
                // Upsert; any failure is only logged.
                landingPageData.Screenshot = generator.GetScreenshotOfUrlAsBase64String(path, 800, 600, 0, 0, true);
                LandingPageDal.Upsert(landingPageData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }
        }
    }
}
