/*
 * Holds one redirect: a source URL, a target URL, the HTTP status code to send, the site, and
 * whether it is active.
 */
using System;
using System.Net;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    [Serializable]
    public class RedirectData : CmsData<RedirectData>
    {
        #region Helper Properties

        public Int64 Id { get; set; }
        public bool Active { get; set; }
        public Int64 SiteId { get; set; }
        public String SourceURL { get; set; }
        public String TargetURL { get; set; }
        public HttpStatusCode StatusCode { get; set; }

        #endregion
    }
}
