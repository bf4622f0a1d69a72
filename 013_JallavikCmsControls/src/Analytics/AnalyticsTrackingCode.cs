namespace Jallavik.Cms.Analytics
{
    using System.Collections.Generic;
    using System.Web.UI;

    /// <summary>
    /// Puts the site's analytics tracking code on a page: the tracking script of each analytics
    /// provider configured for the request's host (IAnalytics.GetBeaconData), once per page. The
    /// controls call it as they initialize.
    /// </summary>
    public static class AnalyticsTrackingCode
    {
        private const string PageKey = "JallavikAnalyticsTrackingCode";

        public static void Register(Page page)
        {
            if (page == null || page.Items[PageKey] != null)
            {
                return;
            }
            page.Items[PageKey] = true;
            List<BeaconData> beacons = ObjectFactory.GetAnalytics().GetBeaconData(page.Request.Url.Host);
            if (beacons == null)
            {
                return;
            }
            foreach (BeaconData beacon in beacons)
            {
                if (beacon != null && !string.IsNullOrEmpty(beacon.TrackingCodePath))
                {
                    page.ClientScript.RegisterClientScriptInclude(typeof(AnalyticsTrackingCode), beacon.TrackingCodePath, page.ResolveUrl(beacon.TrackingCodePath));
                }
            }
        }
    }
}
