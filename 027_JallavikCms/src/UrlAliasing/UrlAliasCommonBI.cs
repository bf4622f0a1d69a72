using System;
using System.Collections.Generic;
using System.Linq;
using System.Web;
using Jallavik.Cms.Common;
using Jallavik.Cms;
using Jallavik.Cms.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// This class determines the url alias for content created in Jallavik.
    /// </summary>
    public class UrlAliasCommonBI
    {
        
        /// <summary>
        /// Created lazily by GetInstance, so it exists only after the first access and then lives
        /// as long as this object.
        /// </summary>
        private UrlAliasCommonBL _UrlAliasingCommon;
        private EkRequestInformation _RequestInfo;
        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager _requestManager;
        /// <summary>
        /// Filled lazily by GetAliasManager with the request information given to the constructor.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager m_EkUrlAliasManualBL;

        ///<summary>
        /// constructor
        ///</summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        public UrlAliasCommonBI(EkRequestInformation requestInformation)
        {
            // Every lazy manager below is built from this value, so whatever is passed here (null
            // included) reaches them unchanged.
            _RequestInfo = requestInformation;
        }

        #region Properties

        #region GetAliasManager
        /// <summary>
        /// Gets alias manager
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IAliasManager GetAliasManager
        {
            get
            {
                // Built on first use and reused afterwards; it is not locked, so an instance
                // should not be shared across threads during first access.
                if (this.m_EkUrlAliasManualBL == null)
                   this.m_EkUrlAliasManualBL = ObjectFactory.GetAliasManager(_RequestInfo);
                return this.m_EkUrlAliasManualBL;
            }
        }
        #endregion

        #region GetRequestManager
        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager GetRequestManager
        {
            get
            {
                // Lazy like GetAliasManager: the manager is created once per instance from
                // _RequestInfo and is not locked.
                if (_requestManager == null)
                    _requestManager = ObjectFactory.GetURLRequestManager(_RequestInfo);
                return _requestManager;
            }
        }
        #endregion

        #region GetInstance
        private UrlAliasCommonBL GetInstance
        {
            get
            {
                // Built only when first needed, from the request information kept by the
                // constructor.
                if (_UrlAliasingCommon == null)
                    _UrlAliasingCommon = new UrlAliasCommonBL (_RequestInfo);
                return _UrlAliasingCommon;
            }
        }
        #endregion

        #endregion

        #region GetCustomExtensionList

        /// <summary>
        /// Gets the list of custom extensions set in web.Config
        /// </summary>
        public static List<string> CustomExtensionList()
        {
            // Each call builds a new settings manager from the current request information, and
            // nothing is cached here.
            Jallavik.Cms.Settings.UrlAliasing.IAliasSettingsManager m_AliasSettingMBL = ObjectFactory.GetAliasSettingsManager(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            return m_AliasSettingMBL.GetAllExtensionsOnly();
        }

        #endregion

        #region GetTargetUrl

        #region Instance

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public string GetTarget(Uri url)
        {
            string Target = "";

            // Uses the content language of the request information passed to the constructor, not
            // one read from the URL.
            AliasData oAliasData = GetRequestManager.GetTarget(url, _RequestInfo.ContentLanguage);


            // A null result and a result with an empty TargetURL are treated alike, so "" means
            // there is no alias target.
            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                Target = oAliasData.TargetURL;


            return Target;
        }

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public string GetTarget(HttpContext context)
        {
            string Target = "";

            // Throws if context is null, because Request is read before any check.
            AliasData oAliasData = GetRequestManager.GetTarget(context.Request.Url, _RequestInfo.ContentLanguage);


            // An empty string, never null, comes back when no target is found.
            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                Target = oAliasData.TargetURL;


            return Target;
        }

        #endregion

        #region Shared


        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public static string GetTargetUrl(HttpContext context)
        {
            // Goes through the request information provider, not through an instance, so the
            // current request's settings apply.
            return GetTargetUrl(context.Request.Url);
        }

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public static string GetTargetUrl(HttpContext context, ref EkRequestInformation Reqinfo)
        {

            string target = "";

            // The language comes from the provider's request information while the manager is
            // built from Reqinfo, so the two may belong to different requests.
            EkRequestInformation ri = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager trm = ObjectFactory.GetURLRequestManager(Reqinfo);
            // Reqinfo is passed by ref, but this method never assigns it.
            AliasData oAliasData = trm.GetTarget(context.Request.Url, ri.ContentLanguage);

            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                target = oAliasData.TargetURL;

            return target;
        }

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public static string GetTargetUrl(Uri url)
        {
            string Target = "";

            AliasData oAliasData = null;


            EkRequestInformation ri = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Settings.UrlAliasing.IUrlRequestManager trm = ObjectFactory.GetURLRequestManager(ri);

             // The same provider value supplies both the manager and the language, unlike the
             // overload that takes Reqinfo.
             oAliasData = trm.GetTarget(url, ri.ContentLanguage);
           


            // The result is "" rather than null when no alias matches, so callers can compare with
            // string.Empty.
            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                Target = oAliasData.TargetURL;


            return Target;
        }

        #endregion

        #endregion

        #region GetAliasForContent
        #region Instance
        /// <summary>
        /// Gets the alias url for the browsing device
        /// </summary>
        /// <param name="contentId">id to of the content for which url alias is required.</param>
        /// <returns>Alias URL for the content</returns>
        public string GetAliasForContent(long contentId)
        {
            // Throws if GetAlias returns null; the static overload checks for null and falls back
            // to "".
            return GetAliasManager.GetAlias(contentId, _RequestInfo.ContentLanguage, EkEnumeration.TargetType.Content).Alias;
        }

        #endregion

        #region Shared

        /// <summary>
        /// Gets the alias url for the browsing device
        /// </summary>
        /// <param name="contentId">id to of the content for which url alias is required.</param>
        /// <param name="LanguageId">Language id</param>
        /// <returns>Url alias.</returns>
        public static string GetAliasForContent(long contentId, int LanguageId)
        {
            string strAlias = "";

            EkRequestInformation ri = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Settings.UrlAliasing.IAliasManager aliasManager = ObjectFactory.GetAliasManager(ri);
            // The caller chooses the language here, unlike the instance overload, which uses the
            // request's content language.
            AliasData oAliasData = aliasManager.GetAlias(contentId, LanguageId, EkEnumeration.TargetType.Content);

            // TargetURL is returned here, not Alias, as the instance overload does.
            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                strAlias = oAliasData.TargetURL;

            return strAlias;
        }

        #endregion

        #endregion

        #region GetAliasForUser

        #region Shared
        /// <summary>
        /// Gets Alias URL for the user
        /// </summary>
        /// <param name="userId">User to find</param>
        /// <returns>Alias URL for the user</returns>
        public static string GetAliasForUser(long userId)
        {
            string strAlias = "";

            EkRequestInformation ri = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Settings.UrlAliasing.IAliasManager aliasManager = ObjectFactory.GetAliasManager(ri);
            // The current request's content language is always used; no language can be passed in.
            AliasData oAliasData = aliasManager.GetAlias(userId, ri.ContentLanguage, EkEnumeration.TargetType.User);

            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                strAlias = oAliasData.TargetURL;

            return strAlias;
        }
        #endregion
        #endregion

        #region GetAliasForGroup

        #region Shared

        /// <summary>
        /// Gets the alias for the group
        /// </summary>
        /// <param name="groupId">groupid to find</param>
        /// <returns>Alias URL of group</returns>
        public static string GetAliasForGroup(long groupId)
        {
            string strAlias = "";

            EkRequestInformation ri = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            Jallavik.Cms.Settings.UrlAliasing.IAliasManager aliasManager = ObjectFactory.GetAliasManager(ri);
            // Same pattern as the user lookup, but with the Group target type, so group and user
            // ids are looked up separately.
            AliasData oAliasData = aliasManager.GetAlias(groupId, ri.ContentLanguage, EkEnumeration.TargetType.Group);

            if (oAliasData != null && !string.IsNullOrEmpty(oAliasData.TargetURL))
                strAlias =oAliasData.TargetURL;

            return strAlias;
        }

        #endregion
        #endregion

        #region Helper Methods
        #region GetWorkAreaFile

        /// <summary>
        /// Method to find file is from workarea or not.
        /// </summary>
        /// <param name="PhysicalPath">File Physical Path </param>
        /// <returns> Returns true if if file is from workarea else false.</returns>
        public static bool IsWorkAreaFile(string PhysicalPath)
        {
            // Throws if PhysicalPath is null, because the helper calls ToLower on it.
            return UrlAliasCommonBL.IsWorkAreaFile(PhysicalPath);
        }

        #endregion

        #region IsWorkFile2

        /// <summary>
        /// Returns false for a null context instead of throwing.
        /// </summary>
        public static bool IsWorkAreaFile(HttpContext context)
        {
            return UrlAliasCommonBL.IsWorkAreaFile(context);
        }

        #endregion

        #region IsUrlAliasExtension

        /// <summary>
        /// Internal method to determine if the url alias httphandler needs to be invoked or not.
        /// </summary>
        public static bool IsUrlAliasExtension(HttpContext context)
        {
            // Returns false for a null context, so the handler is then skipped.
            return UrlAliasCommonBL.IsUrlAliasExtension(context);

        }
        #endregion

        #region UrlForDeviceModel


        /// <summary>
        /// Checks if there exists any url for the passed device model else returns the url.
        /// </summary>
        /// <param name="modelName">Device Model</param>
        /// <param name="url">Alias URL</param>
        /// <returns>Returns the url for the device model found else returns the url.</returns>
        public static string GetUrlForDeviceModel(string modelName, string url)
        {

            // Returns the url passed in when no template matches the device model.
            return UrlAliasCommonBL.GetUrlForDeviceModel(modelName, url);

        }

        #endregion
        #endregion
    }
}
