namespace Jallavik.Cms.Controls
{
    using System;
    using System.Web;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.UI.CommonUI;

    /// <summary>
    /// The controls' connection to the CMS. At run time (a request is being served) it hands on
    /// to the CMS APIs of the site it runs in: api (ApplicationAPI), contentapi and apiSupport, which share the request's information and its content language. At design
    /// time (no request) the controls talk to the site's server control web service (ws), whose
    /// address is the site path (the setting WSPath). The other parts of this class
    /// (CmsConnection.*.cs) hold the members that each family of controls calls.
    /// </summary>
    public partial class CmsConnection
    {
        private static string _sitePath = string.Empty;
        private static bool _wsExists;
        private CmsWebService.ServerControlWS _ws;

        public ApplicationAPI api;
        public ContentAPI contentapi;
        public ApiSupport apiSupport;

        public CmsConnection()
        {
            if (RunTime)
            {
                api = new ApplicationAPI();
                contentapi = new ContentAPI();
                apiSupport = new ApiSupport();
            }
        }

        private static bool RunTime
        {
            get { return HttpContext.Current != null; }
        }

        /// <summary>The design-time web service at the site path (WsDneException with no site path); null at run time.</summary>
        public CmsWebService.ServerControlWS ws
        {
            get
            {
                if (_ws == null && !RunTime && !string.IsNullOrEmpty(_sitePath))
                {
                    _ws = new CmsWebService.ServerControlWS();
                    _ws.Url = _sitePath;
                    _wsExists = true;
                }
                if (_ws == null && !RunTime)
                {
                    throw new WsDneException();
                }
                return _ws;
            }
        }

        /// <summary>True once the design-time web service has been set up.</summary>
        public static bool WSExists
        {
            get { return _wsExists; }
        }

        public static string GetSitePath()
        {
            return _sitePath;
        }

        public static void SetSitePath(string path)
        {
            _sitePath = path ?? string.Empty;
        }

        /// <summary>The language the APIs read and write content in.</summary>
        public int LanguageID
        {
            get { return api != null ? api.ContentLanguage : 0; }
            set
            {
                if (api == null)
                {
                    return;
                }
                api.ContentLanguage = value;
                contentapi.ContentLanguage = value;
                apiSupport.ContentLanguage = value;
            }
        }

        public bool IsLoggedIn()
        {
            return RunTime ? api.IsLoggedIn : false;
        }

        public bool LoggedInRT()
        {
            return RunTime && api != null && api.IsLoggedIn;
        }

        public long UserID()
        {
            return api != null ? api.UserId : 0;
        }

        public string UserName()
        {
            return api != null ? api.RequestInformationRef.LoggedInUsername : string.Empty;
        }

        public string GetApplicationPath()
        {
            return RunTime ? api.ApplicationPath : ws.GetApplicationPath();
        }

        /// <summary>A "res_" resource name's text in the current language (through the web service at design time).</summary>
        public string LocalizeString(string name)
        {
            return RunTime ? api.EkMsgRef.GetMessage(name) : ws.LocalizeString(name, LanguageID);
        }

        /// <summary>Whether the logged-in user holds the permission on an object (0: the site) of the given kind.</summary>
        public bool IsAllowed(long id, int language, PermissionedAction action, PermissionedType type)
        {
            return RunTime && contentapi.EkContentRef.IsAllowed(id, language, type.ToString().ToLowerInvariant(), action.ToString());
        }

        public bool IsAllowed(long id, int language, PermissionedAction action)
        {
            return IsAllowed(id, language, action, PermissionedType.Implicit);
        }

        /// <summary>The XML text transformed by the XSLT text (an error's message in place of the output).</summary>
        public string TransformXslt(string xml, string xslt)
        {
            return EkXml.XSLTransform(xml, xslt, false, false, null, true, null);
        }

        /// <summary>The work area's icon for a content item's type.</summary>
        public string GetImageForContent(ContentBase content)
        {
            string icons = GetApplicationPath() + "images/ui/icons/";
            long type = Convert.ToInt64(content.ContentType);
            if (type == (long)EkEnumeration.CMSContentType.Forms)
            {
                return icons + "contentForm.png";
            }
            if (EkConstants.IsAssetContentType(type, true) && content.AssetInfo != null)
            {
                return icons + "filetypes/" + System.IO.Path.GetExtension(content.AssetInfo.FileName).TrimStart('.').ToLowerInvariant() + ".png";
            }
            return icons + "contentHtml.png";
        }
    }
}

namespace Jallavik.Cms
{
    /// <summary>A permission that CmsConnection.IsAllowed checks (the permission key of EkContent.IsAllowed).</summary>
    public enum PermissionedAction
    {
        Write,
        ReadWrite,
        ArchiveRead,
        IsLoggedIn,
        Collaborate,
        ManageGroupCollaboration
    }

    /// <summary>The kind of object a permission is checked on (the request type of EkContent.IsAllowed).</summary>
    public enum PermissionedType
    {
        Implicit,
        Content,
        CommunityFolder
    }
}
