namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.Drawing;
    using System.Drawing.Imaging;
    using System.IO;
    using System.Web;
    using Jallavik.Cms.Common;
    using Utility = Jallavik.Cms.CampaignManagement.Utility;

    /// <summary>
    /// Takes screenshots of pages (landing pages, calls to action) with the WebsitesScreenshot
    /// component and hands them back as base64 JPEG text.
    /// </summary>
    internal class ScreenShotGenerator : IScreenShotGenerator
    {
        /// <summary>
        /// The page of a call to action's html, in preview, as the embed code asks for it.
        /// </summary>
        private const string CallToActionHtmlUrl = "{0}api/ux/campaignmanagement/CallToAction/{1}/gethtml/?lang={2}&preview=true";

        /// <summary>
        /// Screenshot of a call to action in a language, as a data URI.
        /// </summary>
        public string GetCTAScreenshot(long ctaId, int langId, HttpRequest request = null)
        {
            EkRequestInformation requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            string url = Utility.MakeAbsoluteOnCurrentDomain(string.Format(CallToActionHtmlUrl, requestInformation.SitePath, ctaId, langId), requestInformation, request);
            return GetScreenshotOfUrlAsBase64String(url);
        }

        /// <summary>
        /// Screenshot of the page at url in a browser of the given size, scaled to the thumbnail size
        /// when one is given, as base64 JPEG text; with addResourcePrefix, as a data URI.
        /// </summary>
        public string GetScreenshotOfUrlAsBase64String(string url, int browserHeight = 800, int browserWidth = 600,
            int thumbNailHeight = 0, int thumbNailWidth = 0, bool addResourcePrefix = true)
        {
            WebsitesScreenshot.WebsitesScreenshot screenshot = new WebsitesScreenshot.WebsitesScreenshot(string.Empty);
            screenshot.ImageHeight = browserHeight;
            screenshot.ImageWidth = browserWidth;
            if (screenshot.CaptureWebpage(url) != WebsitesScreenshot.WebsitesScreenshot.Result.Captured)
            {
                throw new InvalidOperationException("The page could not be captured: " + url);
            }
            if (thumbNailHeight > 0 && thumbNailWidth > 0)
            {
                screenshot.ImageHeight = thumbNailHeight;
                screenshot.ImageWidth = thumbNailWidth;
            }
            using (MemoryStream stream = new MemoryStream())
            using (Bitmap image = screenshot.GetImage())
            {
                image.Save(stream, ImageFormat.Jpeg);
                string base64 = Convert.ToBase64String(stream.ToArray());
                return addResourcePrefix ? "data:image/jpeg;base64," + base64 : base64;
            }
        }
    }
}
