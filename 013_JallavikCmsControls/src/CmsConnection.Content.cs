/*
 * Forwards the content controls' requests to the CMS APIs held by the connection. Many methods
 * first call SetLanguage, so a positive language id from the control switches LanguageID before
 * the API call; they then return the API's result or its Item. Teaser and id-based lists can be
 * shuffled in place by Shuffle. Menu output takes two calls: GetMenuData fetches the menu, and
 * GetMenu turns that result into an XmlDocument. CmsLogin changes the user id on api, contentapi
 * and apiSupport, and later calls on the same connection, such as GetFriendStatus and
 * GetFavoriteId, then act for that user.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Collections;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Xml;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.UI.CommonUI;

    /// <summary>
    /// The members of CmsConnection that the content controls call (content blocks, lists,
    /// collections, metadata, menus, breadcrumbs, site maps, languages, login): each hands on to
    /// the CMS APIs of the request (ApplicationAPI, ApiSupport, ContentAPI, UserAPI), in the
    /// language the control asks for; at design time to the server control web service.
    /// </summary>
    public partial class CmsConnection
    {
        /// <summary>
        /// Only a positive id replaces LanguageID. An id of 0 or below, such as -1, leaves the
        /// connection's current language as it is.
        /// </summary>
        private void SetLanguage(int languageId)
        {
            if (languageId > 0)
            {
                LanguageID = languageId;
            }
        }

        /// <summary>
        /// Shuffles in place and returns the same reference, so the caller's array is reordered
        /// too. Walking i down from the last index, each slot swaps with a random j in 0..i. For
        /// three items, i=2 picks j from 0..2, then i=1 picks j from 0..1. With random false or a
        /// null array the input comes back untouched, and arrays of length 0 or 1 skip the loop.
        /// </summary>
        private static ContentBase[] Shuffle(ContentBase[] items, bool random)
        {
            if (random && items != null)
            {
                Random order = new Random();
                for (int i = items.Length - 1; i > 0; i--)
                {
                    int j = order.Next(i + 1);
                    ContentBase swap = items[i];
                    items[i] = items[j];
                    items[j] = swap;
                }
            }
            return items;
        }

        /// <summary>
        /// request is passed by ref, so anything LoadCollectionItems writes into it reaches the
        /// caller; only the result's Item is returned.
        /// </summary>
        public ContentBase[] GetCollectionItems(ref CollectionRequest request)
        {
            SetLanguage(request.Language);
            return api.LoadCollectionItems(ref request).Item;
        }

        public string RssCollection(long collectionId, int languageId)
        {
            SetLanguage(languageId);
            return api.ecmRssCollection(collectionId);
        }

        /// <summary>
        /// Items are loaded first and only then optionally shuffled, so a shuffled result is still
        /// the loader's full set.
        /// </summary>
        public ContentBase[] GetTeaserItems(ref TeasersRequest request, bool random, int languageId, Page page)
        {
            SetLanguage(languageId);
            return Shuffle(api.LoadTeasers(ref request, page).Item, random);
        }

        public string RssSummary(string folder, bool recursive, string orderBy, int maxResults, int languageId, string contentType)
        {
            SetLanguage(languageId);
            return api.ecmRssSummary(folder, recursive, orderBy, maxResults, contentType);
        }

        public ContentBase[] LoadContentListByIds(ref ContentRequest request, bool random, int languageId, Page page)
        {
            SetLanguage(languageId);
            // The request's host name goes to the loader; without a page an empty host is passed
            // instead.
            return Shuffle(contentapi.EkContentRef.LoadContentListByIds(ref request, page != null ? page.Request.Url.Host : string.Empty), random);
        }

        public string GetRssForContentList(string contentIds, int languageId, string orderBy)
        {
            SetLanguage(languageId);
            return contentapi.GetRssForContentList(contentIds);
        }

        public string GenerateRssForContents(ContentBase[] items, int languageId, string orderBy)
        {
            SetLanguage(languageId);
            return contentapi.GenerateRssForContents(items);
        }

        /// <summary>Content whose metadata KeyWordName holds KeyWordValue, in a folder (and below it).</summary>
        public ContentBase[] GetMetaDataListItems(string keyWordName, string keyWordValue, bool exactPhrase, long folderId, bool recursive, int maxNumber,
            CmsWebService.ContentOrderBy orderBy, CmsWebService.OrderByDirection sortOrder, CmsWebService.CMSContentType contentType, bool getHtml,
            bool getAnalyticsData, bool preview, int languageId, Page page, bool enablePaging, ref PageRequestData pagingData,
            string valueSeparator, bool matchAllValues, ref bool privateExists)
        {
            // Each CmsWebService enum is cast to its EkEnumeration counterpart by underlying
            // numeric value, not by name, so the paired enums must keep matching values.
            // getAnalyticsData is passed last, out of this method's parameter order. pagingData
            // and privateExists go by ref, so the loader's updates reach the caller.
            SetLanguage(languageId);
            return apiSupport.LoadContentByMetaData(keyWordName, keyWordValue, exactPhrase, folderId, recursive, maxNumber, (EkEnumeration.ContentOrderBy)orderBy,
                (EkEnumeration.OrderByDirection)sortOrder, (EkEnumeration.CMSContentType)contentType, getHtml, preview, page, enablePaging, ref pagingData,
                valueSeparator, matchAllValues, ref privateExists, getAnalyticsData).Item;
        }

        public PageMetadataItems LoadMetadata(string itemList, int languageId)
        {
            SetLanguage(languageId);
            return api.LoadMetaData(itemList).Item;
        }

        public CustomAttributeList GetContentMetadata(long contentId)
        {
            return contentapi.GetContentMetadataList(contentId);
        }

        /// <summary>A content block's output at design time, from the web service.</summary>
        public string ShowContentBlockEx(long contentId, string xslt, int overrideNumber, int languageId)
        {
            // Goes to the web service ws rather than the request APIs, and languageId is handed to
            // it directly instead of through SetLanguage.
            return ws.ShowContentBlockEx(contentId, xslt, overrideNumber, languageId);
        }

        public bool IsMembershipUser()
        {
            // False when api is null; otherwise the request flag must equal exactly 1.
            return api != null && api.RequestInformationRef.IsMembershipUser == 1;
        }

        public EkEnumeration.CMSContentType ConvertcontentTypeTo(CmsWebService.CMSContentType contentType)
        {
            // Converts by member name, unlike the numeric casts in GetMetaDataListItems. A name
            // that EkEnumeration.CMSContentType lacks makes Enum.Parse throw ArgumentException.
            return (EkEnumeration.CMSContentType)Enum.Parse(typeof(EkEnumeration.CMSContentType), contentType.ToString());
        }

        /// <summary>True when the request carries the named analytics marker (query string or cookie).</summary>
        public bool FireTrackingEvent(HttpRequest request, string name)
        {
            // A null request yields false. Only the presence of the query string entry or cookie
            // counts, not its value.
            return request != null && (request.QueryString[name] != null || request.Cookies[name] != null);
        }

        /// <summary>A menu's items (the menu and its submenus) for the XSLT menus.</summary>
        public ApiSupport.MenuDataResult GetMenuData(long menuId, int languageId, bool suppressAddEdit, double cacheInterval, ref bool privateExists)
        {
            SetLanguage(languageId);
            ApiSupport.MenuDataResult result = new ApiSupport.MenuDataResult();
            // The preview flag is taken from the ApplicationAPI, not from the control;
            // privateExists is passed through by ref.
            result.Item = contentapi.EkContentRef.GetNextGenMenuDSByID(menuId, api.CmsPreview, suppressAddEdit, cacheInterval, ref privateExists);
            return result;
        }

        /// <summary>The menu's items as the XML document (MenuDataResult/Item) that the menu XSLTs read.</summary>
        public XmlDocument GetMenu(ApiSupport.MenuDataResult menuData)
        {
            XmlDocument document = new XmlDocument();
            // With no resolver, LoadXml does not fetch external DTDs or entities named in the menu
            // XML.
            document.XmlResolver = null;
            // A null menuData returns an empty document with no root element rather than throwing.
            if (menuData != null)
            {
                document.LoadXml(apiSupport.GetXmlString(menuData, "menudata"));
            }
            return document;
        }

        public SitemapPath[] GetFolderBreadcrumbPath(long id, bool isContent, int languageId, bool addContentTitle)
        {
            SetLanguage(languageId);
            // isContent is negated before it is passed: a content id sends false and a folder id
            // sends true.
            return contentapi.GetFolderBreadcrumbPath(id, !isContent, addContentTitle);
        }

        public string RenderFolderBreadcrumbHtml(SitemapPath[] nodes, string separator, bool linkNodes, string linkTarget, bool vertical, string pageUrl)
        {
            return contentapi.RenderFolderBreadcrumbHtml(nodes, separator, linkNodes, linkTarget, vertical, pageUrl);
        }

        public long GetFolderID(string folderPath)
        {
            return api.GetFolderIdFromPath(folderPath);
        }

        public WebsiteMap GetWebSitemap(long folderId, int languageId, bool sameLevelNodes)
        {
            SetLanguage(languageId);
            return contentapi.GetWebsiteMap(folderId, sameLevelNodes);
        }

        public string RenderWebSitemap(WebsiteMap sitemap, string displayType, string className, int maxLevel, int startLevel, string pageUrl, Page page)
        {
            // An empty pageUrl falls back to the current request's raw URL, but only when a page
            // is supplied; otherwise the empty value reaches the renderer.
            if (string.IsNullOrEmpty(pageUrl) && page != null)
            {
                pageUrl = page.Request.RawUrl;
            }
            return contentapi.RenderWebsiteMap(sitemap, displayType, className, maxLevel, startLevel, pageUrl);
        }

        /// <summary>The site's active languages at design time (Languages/Language elements with Name and ID).</summary>
        public XmlDocument GetLanguageList()
        {
            XmlDocument document = new XmlDocument();
            // The web service's node is reparsed through OuterXml into a fresh standalone document
            // for the caller.
            document.LoadXml(ws.GetLanguageList().OuterXml);
            return document;
        }

        /// <summary>The site's active languages, each a Hashtable with Name and ID, keyed by id.</summary>
        public Hashtable GetLanguageListRT()
        {
            // Keyed by language id, so a repeated id keeps only its last entry. Hashtable
            // enumeration order is not defined, so GetLanguageSelect may list languages in any
            // order.
            Hashtable languages = new Hashtable();
            foreach (LanguageData language in new SiteAPI().GetAllActiveLanguages())
            {
                Hashtable item = new Hashtable();
                item["Name"] = language.Name;
                item["ID"] = language.Id;
                languages[language.Id] = item;
            }
            return languages;
        }

        public int GetDefualtLanguageID()
        {
            return api.DefaultContentLanguage;
        }

        public int GetCurrentLanguageID()
        {
            return api.ContentLanguage;
        }

        public bool GetMultiLangenabledState()
        {
            // Multilingual counts as enabled only when the flag is exactly 1.
            return api.EnableMultilingual == 1;
        }

        /// <summary>
        /// A language drop-down: the label and the site's active languages, the current one
        /// selected; choosing one reloads the page with it (LangType).
        /// </summary>
        public string GetLanguageSelect(int languageId, string label)
        {
            StringBuilder html = new StringBuilder();
            // The label is HTML-encoded. The inline script strips any existing LangType pair from
            // the URL and appends the chosen one. For /p?a=1&LangType=2&b=3, choosing 5 replaces
            // '&LangType=2&' with '&', giving /p?a=1&b=3, then adds '&' to yield
            // /p?a=1&b=3&LangType=5. /p?LangType=2 becomes /p? and then /p?LangType=5, with no
            // extra separator.
            html.Append("<label>").Append(HttpUtility.HtmlEncode(label)).Append(" <select name=\"LangType\" onchange=\"var u=location.href.replace(/([?&])LangType=[^&]*&?/i,'$1');location.href=u+(u.indexOf('?')<0?'?':(/[?&]$/.test(u)?'':'&'))+'LangType='+this.value;\">");
            foreach (DictionaryEntry entry in GetLanguageListRT())
            {
                Hashtable language = (Hashtable)entry.Value;
                int id = Convert.ToInt32(language["ID"]);
                // Only the option whose id equals languageId is marked selected; names are
                // HTML-encoded.
                html.Append("<option value=\"").Append(id).Append(id == languageId ? "\" selected=\"selected\">" : "\">")
                    .Append(HttpUtility.HtmlEncode(Convert.ToString(language["Name"]))).Append("</option>");
            }
            html.Append("</select></label>");
            return html.ToString();
        }

        /// <summary>The login (or logout) form of the request's user.</summary>
        public string GetLogin(int languageId, bool onlyMember, bool suppressHelp, bool autoLogin, bool promptLogout, EkEnumeration.AutoAddUserTypes autoAddType)
        {
            SetLanguage(languageId);
            return api.ecmLogin(onlyMember, suppressHelp, autoLogin, promptLogout, autoAddType);
        }

        /// <summary>Logs the user in (the CMS's authentication cookie) and makes the APIs act for that user.</summary>
        public void CmsLogin(string userName, string password, string domain)
        {
            UserAPI users = new UserAPI();
            // The server name is read from HttpContext.Current, so this needs a live HTTP request.
            UserData user = users.logInUser(userName, password, HttpContext.Current.Request.ServerVariables["SERVER_NAME"], domain, string.Empty, EkEnumeration.AutoAddUserTypes.None);
            // A null user or an id of 0 or below counts as a failed login: no cookie is set and
            // the three APIs keep their previous user id. On success all three switch together, so
            // later calls on this connection act for the new user.
            if (user != null && user.Id > 0)
            {
                users.SetAuthenticationCookie(user);
                api.UserId = user.Id;
                contentapi.UserId = user.Id;
                apiSupport.UserId = user.Id;
            }
        }
    }
}
