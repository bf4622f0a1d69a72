using System;
using System.Web;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;

namespace Jallavik.Cms.URLAliasing
{
    /// <summary>
    /// Resolves URL aliases on the site's requests: a request for a page whose extension is one of
    /// the aliasing settings' page extensions, outside the work area, is rewritten to the target of
    /// its alias (manual, automatic, pattern or community, through UrlAliasCommonBI). A request
    /// without an alias goes on unchanged.
    /// </summary>
    public class UrlAliasModule : IHttpModule
    {
        public void Init(HttpApplication context)
        {
            context.BeginRequest += (sender, e) => RewriteToTarget(((HttpApplication)sender).Context);
        }

        /// <summary>
        /// Rewrites the request to its alias's target, with the request information of the site's
        /// provider. As UrlAliasCommonBL.GetTarget does, a failure to resolve is logged and leaves
        /// the request as it is.
        /// </summary>
        public static void RewriteToTarget(HttpContext context)
        {
            try
            {
                if (!UrlAliasCommonBI.IsUrlAliasExtension(context) || UrlAliasCommonBI.IsWorkAreaFile(context))
                {
                    return;
                }
                EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                string target = new UrlAliasCommonBI(requestInfo).GetTarget(context);
                if (!string.IsNullOrEmpty(target))
                {
                    context.RewritePath(target);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
            }
        }

        public void Dispose()
        {
        }
    }
}
