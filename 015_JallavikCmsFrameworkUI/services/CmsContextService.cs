using System;
using System.Web;
using System.Web.Hosting;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The paths and state of the current request, from the request information that the
    /// ObjectFactory's provider gives. Paths carry no trailing slash: the site path ("" at the root),
    /// the work area, the UI framework under it (FrameworkUI, with its Templates folder) and the UX
    /// folder. A path beginning with "~/" stands for the site path.
    /// </summary>
    public class CmsContextService : ICmsContextService
    {
        private const string Token = "~/";

        private static EkRequestInformation RequestInformation
        {
            get { return ObjectFactory.GetRequestInfoProvider().GetRequestInformation(); }
        }

        public string SitePath
        {
            get { return (RequestInformation.SitePath ?? string.Empty).TrimEnd('/'); }
        }

        public string WorkareaPath
        {
            get { return (RequestInformation.ApplicationPath ?? string.Empty).TrimEnd('/'); }
        }

        public string UIPath
        {
            get { return this.WorkareaPath + "/FrameworkUI"; }
        }

        public string UXPath
        {
            get { return this.WorkareaPath + "/UX"; }
        }

        public string ServerControlTemplatePath
        {
            get { return this.UIPath + "/Templates"; }
        }

        public string Build
        {
            get { return RequestInformation.BuildNumber; }
        }

        public string Version
        {
            get { return RequestInformation.Version; }
        }

        public bool IsContextValid
        {
            get { return EkFunctions.IsContextValid(); }
        }

        /// <summary>
        /// The appSetting ek_IsPresentationServer: a server that only presents the site, where no
        /// editing marks are shown.
        /// </summary>
        public bool IsPresentationServer
        {
            get { return EkFunctions.GetConfigBoolean("ek_IsPresentationServer", false); }
        }

        /// <summary>
        /// Whether the template of the requested page (its file under the site path) has the
        /// toolbar enabled. A page that is no template, or whose template can't be read, has none.
        /// </summary>
        public bool IsToolbarEnabledForTemplate
        {
            get
            {
                if (!this.IsContextValid)
                {
                    return false;
                }

                try
                {
                    string fileName = this.TokenizePath(HttpContext.Current.Request.FilePath);
                    if (!fileName.StartsWith(Token, StringComparison.Ordinal))
                    {
                        return false;
                    }

                    var criteria = new TemplateCriteria();
                    criteria.AddFilter(TemplateDataProperty.FileName, CriteriaFilterOperator.EqualTo, fileName.Substring(Token.Length));
                    var templates = new Jallavik.Cms.Content.DataIO.TemplateManagerDal(RequestInformation).GetList(criteria);
                    return templates.Count > 0 && templates[0].IsToolbarEnabled;
                }
                catch (Exception ex)
                {
                    Jallavik.Cms.Instrumentation.Log.WriteError(ex);
                    return false;
                }
            }
        }

        public bool IsDeviceHTML5
        {
            get { return RequestInformation.IsDeviceHTML5; }
        }

        public string VirtualPath(string path)
        {
            return path != null && path.StartsWith(Token, StringComparison.Ordinal) ? this.SitePath + "/" + path.Substring(Token.Length) : path;
        }

        /// <summary>
        /// The physical path of a path of the site: through the host when the site runs in one,
        /// else under the site's physical path.
        /// </summary>
        public string MapPath(string path)
        {
            string virtualPath = this.VirtualPath(path);
            if (HostingEnvironment.IsHosted)
            {
                return HostingEnvironment.MapPath(virtualPath);
            }

            string sitePath = this.SitePath + "/";
            string relative = virtualPath.StartsWith(sitePath, StringComparison.OrdinalIgnoreCase) ? virtualPath.Substring(sitePath.Length) : virtualPath.TrimStart('/');
            return System.IO.Path.Combine(RequestInformation.PhysicalSitePath ?? string.Empty, relative.Replace('/', System.IO.Path.DirectorySeparatorChar));
        }

        public string UrlDecode(string url)
        {
            return HttpUtility.UrlDecode(url);
        }

        public string TokenizePath(string path)
        {
            string sitePath = this.SitePath + "/";
            return path != null && path.StartsWith(sitePath, StringComparison.OrdinalIgnoreCase) ? Token + path.Substring(sitePath.Length) : path;
        }
    }
}
