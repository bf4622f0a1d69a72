/*
 * Resolves an incoming request URL to the page it should be served from, and looks up aliases for
 * content, users and groups, using manual, automatic, regular-expression and community alias
 * sources. The static GetTarget pipeline works in stages. It filters the request by extension and
 * builds a lookup key from the path. It consults the non-alias cache and the template check. It
 * then asks each enabled alias source in a fixed order, skipping later sources once Target is no
 * longer the empty string. After that it falls back to a default page for extensionless paths,
 * prefixes the site or application path, and carries over a cmsMode query value. Last,
 * GetDeviceTemplate may swap in a device-specific page. When non-alias caching is enabled, lookups
 * that find nothing are recorded so later requests for the same key return early. Instances hold
 * one request context and create per-source managers on first use, for deletions and site listing.
 */
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Linq;
using System.Web;
using Jallavik.Cms.Settings.UrlAliasing;

using Jallavik.Cms.Common;
using Jallavik.Cms;
using Jallavik.Cms.UrlAliasing;
namespace Jallavik.Cms.UrlAliasing
{
    /// <summary>
    /// Implements IUrlAliasing by forwarding to the static lookups below. Per-instance state is the
    /// request context plus manager objects that stay null until a property first reads them.
    /// </summary>
    internal class UrlAliasCommonBL : IUrlAliasing
    {
        //Instance Class Level Declaration
        #region Class Level Declaration

        #region _RequestInfo
        private EkRequestInformation _RequestInfo;
        #endregion

        #region _Settings
        /// <summary>
        /// Filled by CreateInstance during the request-info constructor, and again on demand by
        /// AliasSetting if it is still null.
        /// </summary>
        private UrlAliasSettingsBL _Settings;
        #endregion

        #region _ManualAliasing
        /// <summary>
        /// Null until ManualAliasing is first read; it is then reused for every later manual
        /// deletion on this instance.
        /// </summary>
        private UrlAliasManualBL _ManualAliasing;
        #endregion

        #region _AutoAliasing
        /// <summary>
        /// Null until AutoAliasing is first read; shared by the site, folder and taxonomy
        /// deletions.
        /// </summary>
        private UrlAliasAutoBL _AutoAliasing;
        #endregion

        #region _RegExAliasing
        /// <summary>
        /// Null until RegExAliasing is first read; only site deletion uses it here.
        /// </summary>
        private Jallavik.Cms.Settings.UrlAliasing.UrlAliasRegExBL _RegExAliasing;
        #endregion

        #region LockVariable
        // for use in our multi-threading environment
        private static readonly object Padlock = new object();
        #endregion

        #region _DefaultPage
        private string _DefaultPage = string.Empty;
        #endregion

        #region _UrlAliasCommonDal
        /// <summary>
        /// Created on first read of UrlAliasCommonData with the same request context as the other
        /// managers.
        /// </summary>
        private UrlAliasCommonDal _UrlAliasCommonDal;
        #endregion

        #endregion

        //Instance Class Constructors
        #region Class Constructors

        public UrlAliasCommonBL(EkRequestInformation requestInformation)
        {
            // Stored before CreateInstance so every manager created later from this object is
            // built with the same request context.
            _RequestInfo = requestInformation;
            CreateInstance();
        }

        /// <summary>
        /// Leaves every field at its default, so _RequestInfo stays null and any manager later
        /// created from it receives null.
        /// </summary>
        public UrlAliasCommonBL() { }

        #endregion

        //Instance Public Shared Properties
        #region Public Shared Properities
        #region GetAliasForContent
        public string GetAliasForContent(Int64 contentId)
        {

            string strAlias = string.Empty;
            int language = 0;
            try
            {
                // The language is resolved from the request context, not passed in, so the alias
                // follows whatever language the current request carries.
                language = Utilities.GetContentLanguage(_RequestInfo);
                // Only manual and automatic aliasing count here; with both disabled the result is
                // the empty string even when regular-expression aliasing is on.
                if (UrlAliasSettingsBL.IsManualAliasingEnabled || UrlAliasSettingsBL.IsAutoAliasingEnabled)
                {
                    // Binds to the static (long, int) overload, which adds the non-alias cache
                    // check and the manual-then-auto order.
                    strAlias = GetAliasForContent(contentId, language);
                }
            }
            catch (Exception ex)
            {
                // Any failure, including in language resolution, is written to the event log and
                // swallowed, so callers get the empty string instead of an exception.
                EkException.WriteToEventLog(ex.ToString(), EventLogEntryType.Error);
            }
            return strAlias;



        }
        #endregion
        public Dictionary<Int64, string> GetSiteList()
        {
            // Builds a new manual manager on every call instead of reusing the cached
            // ManualAliasing instance.
            UrlAliasManualBL _manualAliasManager = new UrlAliasManualBL(_RequestInfo);
            return _manualAliasManager.GetSiteList();
        }
        #endregion

        //Instance Public Methods
        #region Public Methods
        #region Delete
        /// <summary>
        /// Deletes the aliases of the given object.
        /// </summary>
        /// <param name="Id">Id of the object.</param>
        /// <param name="objectType">Type of the object.</param>
        public void Delete(Int64 Id, EkEnumeration.UrlAliasDeleteType objectType)
        {
            // The type checks are independent ifs, so each matches at most one branch; a delete
            // type not listed here does nothing.
            if (objectType == EkEnumeration.UrlAliasDeleteType.Folder)
                DeleteAutoFolderAlias(Id);

            if (objectType == EkEnumeration.UrlAliasDeleteType.Taxonomy)
                DeleteAutoTaxonomyAlias(Id);

            if (objectType == EkEnumeration.UrlAliasDeleteType.Library)
                DeleteLinkAlias(Id);

            // A site owns aliases in all three sources, so removal runs manual, then automatic,
            // then regular-expression. An exception in an earlier step stops the later ones, since
            // nothing here catches it.
            if (objectType == EkEnumeration.UrlAliasDeleteType.Site)
            {
                DeleteManualSite(Id);
                DeleteAutoSite(Id);
                DeleteRegExSite(Id);
            }
        }

        #region helpers

        #region Site
        private void DeleteManualSite(Int64 siteId)
        {
            // Removes the site's manual aliases through the lazily created manual manager.
            ManualAliasing.DeleteSite(siteId);
        }
        #endregion

        #region Link
        private void DeleteLinkAlias(Int64 libraryId)
        {
            // Library links are stored with manual aliases, so the manual manager handles them.
            ManualAliasing.DeleteLink(libraryId);
        }
        #endregion

        #region Auto
        private void DeleteAutoSite(Int64 siteId)
        {
            // The single-argument Delete on the auto manager is the site-wide removal; folders and
            // taxonomies use the two-argument form below.
            AutoAliasing.Delete(siteId);
        }
        #endregion

        #region Folder
        private void DeleteAutoFolderAlias(Int64 folderId)
        {
            // The AutoAliasType argument tells the auto manager that the id is a folder id rather
            // than a taxonomy id.
            AutoAliasing.Delete(folderId, EkEnumeration.AutoAliasType.Folder);
        }
        #endregion

        #region Taxonomy
        private void DeleteAutoTaxonomyAlias(Int64 taxonomyId)
        {
            // Same auto-manager call as the folder case, with the id read as a taxonomy id.
            AutoAliasing.Delete(taxonomyId, EkEnumeration.AutoAliasType.Taxonomy);
        }
        #endregion

        #region RegEx
        private void DeleteRegExSite(Int64 siteId)
        {
            // Clears the site's regular-expression rules through the lazily created regex manager.
            RegExAliasing.DeleteSite(siteId);
        }
        #endregion

        #endregion

        #endregion

        #region DeleteCommunityItemCache
        public void DeleteCommunityItemCache(Int64 itemId, EkEnumeration.CommunityAliasType itemType)
        {
            // Static forward; instance state is not used, so any instance clears the same
            // community cache entry.
            UrlAliasCommunityBL.DeleteCommunityItemCache(itemId, itemType);
        }
        #endregion

        #region GetCustomExtensionList
        public static List<string> CustomExtensionList()
        {
            string m_ExtentionString = string.Empty;
            List<string> m_list = new List<string>();

            // A missing appSettings key yields null and the method returns an empty list; a
            // present value is lowercased before being split into extensions.
            m_ExtentionString = ConfigurationManager.AppSettings["ek_CustomHttpExtensions"];
            if (m_ExtentionString != null)
            {
                m_ExtentionString = ConfigurationManager.AppSettings["ek_CustomHttpExtensions"];
                m_list = Utilities.GetFileExtList(m_ExtentionString.ToLower());
            }
            return m_list;
        }

        #endregion

        #endregion



        //Instance Private Helper Methods
        #region Private Helper Functions
        #region GetUrl

        private string GetUrl(Uri argUrl, string argSitePath, bool includeQueryString)
        {
            // Turns a request URL into a site-relative lowercase path. With site path "/" the
            // leading slashes are trimmed: "/About.aspx" becomes "about.aspx". Otherwise every
            // occurrence of the lowercased site path is removed: "/Site1/About.aspx" with
            // "/site1/" becomes "about.aspx".
            string urlToReturn = string.Empty;
            char[] charSeparators = new char[] { '/' };
            if (argSitePath == null)
                argSitePath = string.Empty;

            urlToReturn = argUrl.LocalPath.ToLower();

            if (argSitePath == "/")
            {
                urlToReturn = urlToReturn.TrimStart(charSeparators);
            }
            else
            {
                urlToReturn = urlToReturn.Replace(argSitePath.ToLower(), string.Empty);
            }

            return urlToReturn;
        }
        #endregion

        #region SiteDefaultPage

        /// <summary>
        /// Get sites default page
        /// </summary>
        private string SiteDefaultPage
        {
            get
            {
                // Always yields the empty string.
                return "";
            }
        }
        #endregion

        #region CreateInstance

        /// <summary>
        /// Create object of settings manager
        /// </summary>
        private void CreateInstance()
        {
            // Creates the settings manager only if none exists, so repeated calls keep the same
            // object.
            if (_Settings == null)
                _Settings = new UrlAliasSettingsBL();
        }
        #endregion
        #endregion

        //Instance Private Helper Properities
        #region Private Helper Properties

        #region AutoManaging

        //Returns auto manage instance
        private UrlAliasAutoBL AutoAliasing
        {
            get
            {
                // The assignment inside the return caches the new manager, so later reads take the
                // else branch.
                if (_AutoAliasing == null)
                    return _AutoAliasing = new UrlAliasAutoBL(_RequestInfo);
                else
                    return _AutoAliasing;
            }
        }
        #endregion

        #region RegExManaging
        //Returns regex manage instance
        private Jallavik.Cms.Settings.UrlAliasing.UrlAliasRegExBL RegExAliasing
        {
            get
            {
                // Same lazy pattern as AutoAliasing; the regex manager gets this instance's
                // request context.
                if (_RegExAliasing == null)
                    return _RegExAliasing = new Jallavik.Cms.Settings.UrlAliasing.UrlAliasRegExBL(_RequestInfo);
                else
                    return _RegExAliasing;
            }
        }
        #endregion

        #region ManualManaging
        //Returns  manual manage instance
        private UrlAliasManualBL ManualAliasing
        {
            get
            {
                // Same lazy pattern; Delete's site and library branches share this one manual
                // manager.
                if (_ManualAliasing == null)
                    return _ManualAliasing = new UrlAliasManualBL(_RequestInfo);
                else
                    return _ManualAliasing;
            }
        }
        #endregion

        #region AliasSetting

        /// <summary>
        /// Returns object of settings manager
        /// </summary>
        private UrlAliasSettingsBL AliasSetting
        {
            get
            {
                // Covers the parameterless-constructor path, where CreateInstance never ran.
                if (_Settings == null)
                    _Settings = new UrlAliasSettingsBL();
                return _Settings;
            }
        }
        #endregion

        #region UrlAliasCommonData
        private UrlAliasCommonDal UrlAliasCommonData
        {
            get
            {
                // Data access for this instance, created with the same request context as the
                // managers.
                if (_UrlAliasCommonDal == null)
                    _UrlAliasCommonDal = new UrlAliasCommonDal(_RequestInfo);
                return _UrlAliasCommonDal;
            }
            
        }

        #endregion
        #endregion


        //Static Private Helper Functions
        #region Private Static Helper Functions

        #region AppendQueryString
        private static string AppendQueryString(string target, string queryString, string queryStringValue)
        {
            // Adds one name=value pair to a URL. Only the text before the first comma of the value
            // is used. With target "page.aspx?id=5", name "cmsMode" and value "Preview,Edit", the
            // result is "page.aspx?id=5&cmsMode=Preview". With target "page.aspx" it is
            // "page.aspx?cmsMode=Preview".
            string toget = string.Empty;

            char[] separators = new char[1] { ',' };
            string[] queryStringValues = queryStringValue.Split(separators);

            toget = queryString + "=" + queryStringValues[0];

            int index = target.IndexOf('?');
            if (index == -1)
            {
                toget = "?" + toget;
            }
            else if (index >= 0)
            {
                toget = "&" + toget;
            }

            return target + toget;
        }
        #endregion
        #endregion


        //Shared Private Helper Methods
        #region Private Shared Helper Functions

        #region GetTarget

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public static string GetTarget(Uri url, bool isMultisite, string path)
        {
            // Fetches the current request's information and hands it on by reference, so the full
            // overload can use it as is.
            EkRequestInformation _info = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            return GetTarget(url, isMultisite, path, ref _info);
         }

        /// <summary>
        /// Internal method to get ractual target bit it should return for the incoming request.
        /// </summary>
        public static string GetTarget(Uri url, bool isMultisite, string path, ref EkRequestInformation requestInfo)
        {

            // Target stays the empty string until an alias source, the default page or the device
            // template supplies a value; the empty string is the "no rewrite" answer.
            string Target = string.Empty;
            string phURL = string.Empty;          
            string prodHost = string.Empty;
            string extension = string.Empty;
            string defaultPage = string.Empty;
            string returnUrl = string.Empty;
            int index = 0;
            try
            {
                // Path.GetExtension includes the dot, for example ".aspx". A path ending in "/"
                // with no extension, such as "/news/", is recorded as "/" so folder URLs can be
                // matched by extension.
                extension = System.IO.Path.GetExtension(url.LocalPath);
                if (extension == string.Empty && url.LocalPath.EndsWith("/"))
                {
                    extension = "/";
                }

                // Requests whose extension is not in the configured page-extension list leave at
                // once with the empty string, before any cache or alias lookup.
                if (!IsUrlAliasExtension(url))
                    return Target;


                // Because the parameter is by reference, a replacement created here is also seen
                // by the caller.
                if (requestInfo == null)
                    requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();

                // phURL is the key for every cache and alias lookup below, and also the base of
                // the default-page fallback.
                phURL = Utilities.GetAliasUrl(url, requestInfo.SitePath, false);

                Utilities.WriteToTrace ("");
                Utilities.WriteToTrace(" --------------------------Begin Request--------------------------------- ");
                Utilities.WriteToTrace ("");
                Utilities.WriteToTrace("Url to Find: " + phURL);

                //Gets the production host for multisites.
                if (isMultisite)
                    prodHost = Utilities.GetHost(url, requestInfo.SitePath);


                // When phURL, host and language are already cached as having no alias, every alias
                // source is skipped. Only the device template is tried, with an empty alias.
                if (UrlAliasSettingsBL.EnableNonAliasCaching)
                {
                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("Non Alias check");
                    if (Target == string.Empty)
                    {
                        if (UrlAliasCache.IsNonAlias(phURL, prodHost, requestInfo.ContentLanguage))
                        {
                            Utilities.WriteToTrace("Requested page is in non alias cache");
                            return GetDeviceTemplate(requestInfo.DeviceModel, requestInfo.DeviceOs, requestInfo.DeviceType, url, Target, requestInfo.SitePath);
                        }
                        Utilities.WriteToTrace("Requested page is not in non alias cache");
                    }
                }

                // Single quotes are doubled, so "o'neil" becomes "o''neil". The escaped value is
                // what the alias sources, the later cache entries and the default-page target
                // receive.
                if (phURL.IndexOf("'") > -1)
                {
                    phURL = phURL.Replace("'", "''");
                }

                if (prodHost.IndexOf("'") > -1)
                {
                    prodHost = prodHost.Replace("'", "''");
                }
                // The template check runs only when OverrideTemplate is off and at least one of
                // manual, automatic or regex aliasing is on. A path that names a template is
                // cached as a non-alias and returns the empty string.
                if (!UrlAliasSettingsBL.OverrideTemplate)
                {
                    if (UrlAliasSettingsBL.IsManualAliasingEnabled || UrlAliasSettingsBL.IsAutoAliasingEnabled || UrlAliasSettingsBL.IsRegExAliasingEnabled)
                    {

                        Utilities.WriteToTrace("");
                        Utilities.WriteToTrace("Template check");
                        if (Utilities.HasTemplate(phURL, requestInfo))
                        {
                            Utilities.WriteToTrace("Requested page is a template");
                            AddToNonAliasCache(phURL, prodHost, Utilities.GetContentLanguage(requestInfo));
                            return Target;
                        }
                        Utilities.WriteToTrace("Requested page is not a template.");
                    }
                }

                // Manual aliases are checked first and receive the raw query string as well as the
                // path and host.
                if (UrlAliasSettingsBL.IsManualAliasingEnabled && Target == string.Empty)
                {
                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("Manual alias check");
                    Target = UrlAliasManualBL.GetTarget(phURL, prodHost,url.Query,requestInfo);
                    Utilities.WriteToTrace("Manual Alias Value: " + Target);
                }

                // Automatic aliasing runs only if the manual step left Target empty, and it is
                // also given the extension computed above, "/" for folder URLs.
                if (UrlAliasSettingsBL.IsAutoAliasingEnabled && Target == string.Empty)
                {
                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("Auto alias check");
                    Target = UrlAliasAutoBL.GetTarget(phURL, prodHost, url.Query, extension,requestInfo);
                    Utilities.WriteToTrace("Auto Alias value: " + Target);

                }

                // Regex rules are matched against path plus query, so phURL "products/list.aspx"
                // with query "?id=3" is tested as "products/list.aspx?id=3".
                if (UrlAliasSettingsBL.IsRegExAliasingEnabled && Target == string.Empty)
                {
                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("RegEx alias check");
                    string urlPath = phURL+url.Query;
                    Jallavik.Cms.Settings.UrlAliasing.UrlAliasRegExBI regExAliasingBI = new Jallavik.Cms.Settings.UrlAliasing.UrlAliasRegExBI(requestInfo);
                    Target = regExAliasingBI.GetTarget(urlPath, prodHost);
                    Utilities.WriteToTrace("RegEx Alias value: " + Target);

                }
                // The community source is tried last and gets the original Uri alongside the
                // lookup key.
                if (UrlAliasSettingsBL.IsCommunityAliasingEnabled && Target == string.Empty)
                {
                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("Community alias check");
                    Target = UrlAliasCommunityBL.GetTarget(url, phURL, prodHost, extension);
                    Utilities.WriteToTrace("Community Alias value: " + Target);
                }

                // Targets may hold HTML entities such as "&amp;"; they are decoded before the
                // query string is handled.
                Target = HttpUtility.HtmlDecode(Target);
                // The fallback applies only when no source produced a target and the request path
                // has no extension at all. For example, phURL "news/" with a default page of
                // "default.aspx" gives "news/default.aspx". A non-empty result here also keeps the
                // URL out of the non-alias cache.
                if (String.IsNullOrEmpty(Target) && Path.GetExtension(url.LocalPath) == string.Empty)
                {

                    Utilities.WriteToTrace("");
                    Utilities.WriteToTrace("Default Page check");
                    defaultPage = Utilities.GetDefaultPage(path);
                    Target = phURL + defaultPage;
                    Utilities.WriteToTrace("Default Page value:" + Target);
                }

                if (!String.IsNullOrEmpty(Target))
                {
                    // Targets naming downloadasset.aspx are rooted at the application path; all
                    // others at the site path, so "about.aspx" under site path "/site1/" becomes
                    // "/site1/about.aspx".
                    if (Target.ToLower().IndexOf("downloadasset.aspx") > -1)
                    {
                        Target = requestInfo.ApplicationPath + Target;
                    }
                    else
                    {
                        Target = requestInfo.SitePath + Target;
                    }
                }
                // Of the request's query keys, only cmsmode (matched case-insensitively) is copied
                // onto the target here; the other keys reach only the sources that were given
                // url.Query.
                if (!String.IsNullOrEmpty(Target) && !string.IsNullOrEmpty(url.Query))
                {
                    NameValueCollection col = HttpUtility.ParseQueryString(url.Query);
                    foreach (string qk in col.AllKeys)
                    {
                        if ((qk != null) && (qk.ToLower() == "cmsmode"))
                        {
                            Target = Utilities.AppendQueryString(Target, qk, col[qk]);
                            // This guards against a duplicate preview flag. Take target
                            // "/p.aspx?cmsMode=Preview": appending gives
                            // "/p.aspx?cmsMode=Preview&cmsMode=Preview". Removing the 16
                            // characters of "&cmsMode=Preview" still leaves "cmsMode=Preview", so
                            // the appended copy is dropped. The search is case-sensitive, so only
                            // that exact casing is trimmed.
                            index = Target.IndexOf("&cmsMode=Preview");
                            if (index > -1)
                            {
                                returnUrl = Target.Remove(index, 16);
                                if (returnUrl.IndexOf("cmsMode=Preview")>-1)
                                {
                                    Target = Target.Remove(index, 16);
                                }
                            }
                        }
                    }
                }
                // An empty result at this point is recorded in the non-alias cache (when enabled),
                // so the next identical request short-circuits at the earlier cache check.
                if (Target == string.Empty)
                {

                    AddToNonAliasCache(phURL, prodHost, Utilities.GetContentLanguage(requestInfo));
                }
                Utilities.WriteToTrace(" ---------------------------End Request-------------------------------- ");
                // Desktop or unknown devices get Target unchanged; other devices may get a
                // device-specific page instead.
                return GetDeviceTemplate(requestInfo.DeviceModel,requestInfo.DeviceOs, requestInfo.DeviceType, url, Target, requestInfo.SitePath);
            }
            catch (Exception ex)
            {
                // On an exception the device-template step is skipped, and whatever Target held at
                // that moment is returned.
                EkException.LogException(ex);
            }
            return Target;
        }

        /// <summary>
        /// Shorthand overload that supplies an empty OS and device type "0".
        /// </summary>
        private static string GetDeviceTemplate(string deviceModel, Uri origUrl, string alias, string sitePath)
        {
           return GetDeviceTemplate(deviceModel, "", "0", origUrl, alias, sitePath);
        }

        /// <summary>
        /// For desktop or empty models, alias is returned unchanged. Otherwise the template is
        /// looked up by site-relative path: the original request path when alias is empty, or the
        /// alias path with its query split off. For example, alias "/site1/about.aspx?id=2" with
        /// site path "/site1/" looks up "about.aspx" and keeps "?id=2". A template "about-m.aspx"
        /// then yields "/site1/about-m.aspx?id=2". No template returns alias as it was.
        /// </summary>
        private static string GetDeviceTemplate(string deviceModel,string deviceOs,string deviceType, Uri origUrl, string alias, string sitePath)
        {
            string urlAlias = string.Empty;
            string queryStr = string.Empty;
            string strSplit = string.Empty;

            if (deviceModel == EkEnumeration.DefaultDeviceModels.DESKTOP.ToString() || deviceModel==string.Empty)
            {
                return alias;
            }

            if (alias == string.Empty)
            {
                queryStr = origUrl.Query;
                urlAlias = UrlAliasManualBL.GetDeviceTemplate(deviceModel, deviceOs, deviceType, GetTempUrl(origUrl.AbsolutePath, sitePath));
            }
            else if (alias.IndexOf("?") > -1)
            {
                strSplit = alias.Substring(0, alias.IndexOf("?"));
                // Takes everything from the first "?" to the end, so the query keeps its leading
                // "?".
                queryStr = alias.Substring(alias.IndexOf("?"), alias.Length - alias.IndexOf("?"));
                urlAlias = UrlAliasManualBL.GetDeviceTemplate(deviceModel, deviceOs, deviceType, GetTempUrl(strSplit, sitePath));
            }
            else
            {
                urlAlias = UrlAliasManualBL.GetDeviceTemplate(deviceModel, deviceOs, deviceType, GetTempUrl(alias, sitePath));
            }


            if (urlAlias == string.Empty)
            {
                return alias;
            }

            return sitePath + urlAlias + queryStr;


        }
        /// <summary>
        /// String form of GetUrl: lowercases, then trims leading slashes for site path "/" or
        /// removes each occurrence of the site path otherwise.
        /// </summary>
        private static string GetTempUrl(string argUrl, string argSitePath)
        {
            string urlToReturn = string.Empty;
            char[] charSeparators = new char[] { '/' };
            urlToReturn = argUrl.ToLower();

            if (argSitePath == "/")
            {
                urlToReturn = urlToReturn.TrimStart(charSeparators);
            }
            else
            {
                urlToReturn = urlToReturn.Replace(argSitePath.ToLower(), string.Empty);
            }
            return urlToReturn;
        }
        #endregion

        #region AddToNonAliasCache
        /// <summary>
        /// A no-op when non-alias caching is disabled, so callers need not check the setting
        /// themselves.
        /// </summary>
        private static void AddToNonAliasCache(string urltoFind, string productionHost, int contentLangId)
        {
            if (UrlAliasSettingsBL.EnableNonAliasCaching)
            {
                UrlAliasCache.AddNonAlias(urltoFind, productionHost, contentLangId);

            }
        }
        #endregion

        #endregion
        //Shared Public Methods
        #region Public Shared Methods

        #region GetAliasForContent
        public static string GetAliasForContent(Int64 contentId, int languageId)
        {
            string strAlias = string.Empty;
            
            // A cached miss for this content and language returns the empty string without asking
            // either source.
            if (UrlAliasSettingsBL.EnableNonAliasCaching)
            {
                if (UrlAliasCache.IsNonAlias(contentId, languageId))
                    return strAlias;
            }
            if (UrlAliasSettingsBL.IsManualAliasingEnabled)
            {
                strAlias = UrlAliasManualBL.GetAlias(contentId, languageId);
            }

            // Automatic aliases are consulted only when the manual source returned null or empty;
            // regex and community sources are not used for content lookups.
            if (string.IsNullOrEmpty(strAlias) && UrlAliasSettingsBL.IsAutoAliasingEnabled)
            {
                strAlias = UrlAliasAutoBL.GetAlias(contentId, languageId);

            }

            // Misses are cached per content id and language, so one language having no alias does
            // not hide another.
            if (UrlAliasSettingsBL.EnableNonAliasCaching && string.IsNullOrEmpty(strAlias))
            {
                UrlAliasCache.AddNonAlias(contentId, languageId);
            }


            return strAlias;
        }
        #endregion

        #region GetUrlAliasForUser
        public static string GetUrlAliasForUser(Int64 UserId)
        {
            // Forwards to the community source; no non-alias caching applies to user lookups.
            return UrlAliasCommunityBL.GetUrlAliasForUser(UserId);
        }

        #endregion

        #region GetUrlAliasForGroup
        public static string GetUrlAliasForGroup(Int64 GroupId)
        {
            // Forwards to the community source, like the user lookup above.
            return UrlAliasCommunityBL.GetUrlAliasForGroup(GroupId);
        }
        #endregion

        #region IUrlAliasing


        /// <summary>
        /// Gets the alias for the content.
        /// </summary>
        /// <param name="contentId">contentId</param>
        /// <param name="languageId">language id of the content</param>
        /// <returns>Alias Url for the content.</returns>
        string IUrlAliasing.GetAliasForContent(long contentId, int languageId)
        {
            // The interface methods forward to the static versions, so instance and static callers
            // share one lookup path.
            return GetAliasForContent(contentId, languageId);
        }

        string IUrlAliasing.GetUrlAliasForUser(long UserId)
        {
            return GetUrlAliasForUser(UserId);
        }

        string IUrlAliasing.GetUrlAliasForGroup(long GroupId)
        {
            return GetUrlAliasForGroup(GroupId);
        }

        #endregion
        #endregion

        //Shared Public Properties
        #region Public Shared Properties

        #region IsWorkArea

        /// <summary>
        /// Finds the file is from workarea or not. For user friendly URL no need to do any magic
        /// for files that are in workarea.
        /// </summary>
        /// <param name="PhysicalPath">File physical path.</param>
        /// <returns>Returns true if file is from workarea else false.</returns>
        public static bool IsWorkAreaFile(string PhysicalPath)
        {
            // Case-insensitive match on "\workarea\" with backslashes, so it fits Windows physical
            // paths. A null argument throws from ToLower, unlike the HttpContext overload, which
            // returns false for null.
            return (PhysicalPath.ToLower().IndexOf("\\workarea\\") >= 0);
        }
        #endregion

        #region IsWorkArea2

        public static bool IsWorkAreaFile(HttpContext context)
        {
            bool blnReturn = false;
            if (context != null)
            {
                // Tests the request's physical path with the same backslash pattern as the string
                // overload.
                if (context.Request.PhysicalPath.ToLower().IndexOf("\\workarea\\") >= 0)
                    blnReturn = true;
            }
            return blnReturn;
        }
        #endregion

        #region IsUrlAliasExtension

        /// <summary>
        /// Determines if the url alias httphandler needs to be invoked or not. It gets a reference 
        /// to web.config to fetch the mapped extensions and the default extensions.
        /// </summary>
        /// <param name="context">HttpContext of the current request.</param>
        /// <returns>Returns the value determining to continue with the request or not.</returns>
        public static bool IsUrlAliasExtension(HttpContext context)
        {
            bool blnReturn = false;
            if (context != null)
            {
                // A null context yields false; otherwise the request URL goes through the same
                // extension check that GetTarget applies first.
                blnReturn = IsUrlAliasExtension(context.Request.Url);
            }
            return blnReturn;
        }
        #endregion

        #region GetUrlForDeviceModel

        /// <summary>
        /// Checks if there exists any url for the passed device model, returns the url else
        /// returns the url.
        /// </summary>
        /// <param name="modelName">Device Model.</param>
        /// <param name="url">Alias URL.</param>
        /// <returns>Returns the url for the device model found else returns the url.</returns>
        public static string GetUrlForDeviceModel(string modelName, String url)
        {

            // Uses the two-argument lookup, so no device OS or device type takes part in the
            // match.
            return UrlAliasManualBL.GetDeviceTemplate(modelName, url);

        }
        #endregion

        #endregion

        //Shared Private Properties
        #region Private Shared Properties

        private static bool IsUrlAliasExtension(Uri url)
        {

            bool blnReturn = false;
            // The configured list must include the dot, for example ".aspx", and a "/" entry if
            // folder URLs should be aliased.
            List<string> lstExtensions = UrlAliasSettingsBL.PageExtensionList;
            string extension = System.IO.Path.GetExtension(url.LocalPath);
            if (extension == string.Empty && url.LocalPath.EndsWith("/"))
            {
                extension = "/";
            }

            // Comparison ignores case, so "/Page.ASPX" matches a ".aspx" entry.
            if (lstExtensions.Contains(extension, StringComparer.InvariantCultureIgnoreCase))
                blnReturn = true;
            return blnReturn;
        }
        #endregion

    }
}
