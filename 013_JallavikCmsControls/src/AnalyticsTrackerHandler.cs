using System.Web;
using System.Web.SessionState;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// What the AnalyticsTracker control's script posts to ({AppPath}Analytics/tracking/cmsAnalyticsTracker.ashx):
    /// command=TrackVisit records a visit of each of the comma-separated contentIds, with the page's
    /// url and referrer, through AnalyticsAPI.TrackVisit (which keeps the visitor's session rank in
    /// the session). Any other command is answered 400.
    /// </summary>
    public class AnalyticsTrackerHandler : IHttpHandler, IRequiresSessionState
    {
        public bool IsReusable
        {
            get { return true; }
        }

        public void ProcessRequest(HttpContext context)
        {
            if (context.Request["command"] != "TrackVisit")
            {
                context.Response.StatusCode = 400;
                return;
            }

            foreach (string id in (context.Request["contentIds"] ?? string.Empty).Split(','))
            {
                long contentId;
                if (long.TryParse(id, out contentId) && contentId > 0)
                {
                    AnalyticsAPI.TrackVisit(contentId, context.Request["referrer"] ?? string.Empty, context.Request["url"] ?? string.Empty);
                }
            }
        }
    }
}
