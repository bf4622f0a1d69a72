/*
 * Resolves, caches and maintains the site's locale records, and works out which locale an HTTP
 * request wants. Enabled locales are read once through GetList into a static list that every
 * instance shares. ClearCache empties that list, and Add, Update and Delete call it before writing
 * through the LocaleDal. GetRequestedLanguageId first lets the configured LocaleStrategy objects
 * decide or cancel, then tries query-string values, cookies, the host's country-code domain,
 * browser languages and the visitor's country, and stores the result in HttpContext.Current.Items
 * so later calls in the same request skip the search. Before and after hooks wrap Add, Update and
 * Delete so strategies can react, and GetSystemCultures builds LocaleData from the .NET culture
 * list with a derived fallback and right-to-left flag.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Web;
using System.Xml.XPath;
using System.Text.RegularExpressions;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Extensibility;


using EkEnumeration = Jallavik.Cms.Common.EkEnumeration;

namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Locale Object
    /// </summary>
    public class LocaleManager : CmsBusinessObject, ILocaleManager
    {
        #region Static Members

        /// <summary>
        /// Process-wide cache of the enabled locales, shared by all instances and filled lazily by
        /// EnabledLanguages; null means it must be reloaded.
        /// </summary>
        private static List<LocaleData> staticEnabledLanguages;
        /// <summary>
        /// Drops the shared enabled-locale list so the next read of EnabledLanguages queries the
        /// data layer again; Add, Update and Delete call it before changing a locale.
        /// </summary>
        public static void ClearCache()
        {
            // The atomic swap pairs with the CompareExchange in EnabledLanguages, which only fills
            // the slot while it is null.
            System.Threading.Interlocked.Exchange(ref staticEnabledLanguages, null);
        }
        #endregion

        #region Constructor

        /// <summary>
        /// Require: <see cref="Jallavik.Cms.Common.EkRequestInformation" />. To obtain an instance of this class, use <see cref="Jallavik.Cms.ObjectFactory" />.GetLocale() to instantiate this class.
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <exception cref="Jallavik.Cms.Common.UnauthorizedException" />
        /// <exception cref="Jallavik.Cms.Common.ServerException" />
        /// <exception cref="Jallavik.Cms.Common.RepositoryException" />
        /// <exception cref="Jallavik.Cms.Common.DataIntegrityException" />
        public LocaleManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// For internal use only. You will instantiate this class using new Jallavik.Cms.ObjectFactory().GetLocale()-this is the constructor used by Jallavik.Cms.ContentManager().GetEnabledLocales().
        /// </summary>
        private LocaleManager()
        {
        }

        #endregion Constructor

        #region Members


        private LocaleDal dal;
        /// <summary>
        /// Creates the data-access object on first use, bound to this instance's
        /// RequestInformation, and reuses it for later calls on the same instance.
        /// </summary>
        private LocaleDal Dal
        {
            get
            {
                if (dal == null)
                    return dal = new LocaleDal(RequestInformation);
                return dal;
            }
        }

        private List<LocaleStrategy> strategyList;
        /// <summary>
        /// Loads the strategies registered under the "Locale" key through ObjectFactory once per
        /// instance; every hook method and DetermineRequestedLocale walks this list in its stored
        /// order.
        /// </summary>
        protected List<LocaleStrategy> StrategyList
        {
            get
            {
                if (this.strategyList == null)
                {
                    this.strategyList = ObjectFactory.GetStrategyList<LocaleStrategy>("Locale");
                }
                return this.strategyList;
            }
        }

        /// <summary>
        /// Navigator over the CLDR supplemental data file, loaded by GetLanguageTagFromCountryCode
        /// on first need and kept for the life of this instance only, unlike the static locale
        /// cache.
        /// </summary>
        private XPathNavigator defaultLocaleNav;

        /// <summary>
        /// Returns the shared enabled-locale list, loading it on first use or after ClearCache.
        /// </summary>
        private List<LocaleData> EnabledLanguages
        {
            get
            {
                if (staticEnabledLanguages == null)
                {
                    // Sorted by Id descending, so a Find on this list that matches several locales
                    // picks the one with the highest Id.
                    var criteria = new Criteria<LocaleProperty>(LocaleProperty.Id, EkEnumeration.OrderByDirection.Descending);
                    criteria.AddFilter(LocaleProperty.Enabled, CriteriaFilterOperator.EqualTo, true);
                    // int.MaxValue records per page asks for every enabled locale in a single
                    // page.
                    criteria.PagingInfo.RecordsPerPage = int.MaxValue;
                    var locales = GetList(criteria);
                    // CompareExchange stores the fresh list only if the slot is still null, so
                    // when two requests load at once the first stored list wins and the other
                    // result is discarded.
                    System.Threading.Interlocked.CompareExchange(ref staticEnabledLanguages, locales, null);
                }

                return staticEnabledLanguages;
            }
        }

        /// <summary>
        /// Finds and returns a private data elmenent
        /// </summary>
        /// <param name="list"></param>
        /// <param name="id"></param>
        /// <returns></returns>
        public LocaleData FindLocale(List<LocaleData> list, int id)
        {
            // Looks the id up directly; only on a miss does it try one alternative id from the
            // fixed pairs below and search again.
            LocaleData localeData = list.Find(d => d.Id == id);
            if (null == localeData)
            {
                // Example: if 3082 is not in the list, the search is repeated with 1034, and vice
                // versa; 4 falls back to 2052 and 31748 to 1028, but not in reverse; any other
                // missing id returns null without a second search.
                switch (id)
                {
                    case 1034: //ES / ES
                        id = 3082;
                        break;

                    case 3082: //ES / ES-modern
                        id = 1034;
                        break;

                    case 4: //ZH_Hans / CN
                        id = 2052;
                        break;

                    case 31748: //ZH_Hant / TW
                        id = 1028;
                        break;

                    default:
                        return null;
                }

                localeData = list.Find(d => d.Id == id);
            }
            return localeData;
        }

        #endregion Members

        /// <summary>
        /// Retrieves enabled locale properties.
        /// </summary>
        /// <param name="id">ID of locale to get.</param>
        /// <returns>A single instance of LocaleData</returns>
        public LocaleData GetEnabledLocale(int id)
        {
            // Searches only the cached enabled locales, so a disabled locale returns null even if
            // it exists in the data layer.
            return FindLocale(EnabledLanguages, id);
        }

        /// <summary>
        /// Returns collection of all enable locales.
        /// </summary>
        /// <returns>List[LocaleData] of enabled LocaleData objects.</returns>
        public List<LocaleData> GetEnabledLocales()
        {
            // Returns the shared cached list itself, so a caller that modifies it changes what
            // every instance sees until the next ClearCache.
            return EnabledLanguages;
        }

        /// <summary>
        /// Retrieves the collection of enabled languages
        /// </summary>
        /// <param name="ids">IDs for the locales to find.</param>
        /// <returns>List of locales.</returns>
        public List<LocaleData> GetEnabledLocales(List<int> ids)
        {
            // A null id list gives null, while an empty list gives an empty result.
            if (ids == null)
            {
                return null;
            }

            // Each id goes through FindLocale with its alternative-id fallback. Ids with no
            // enabled locale are dropped, so the result can be shorter than the input, and
            // duplicate ids yield duplicate entries.
            return ids.ConvertAll(id => GetEnabledLocale(id)).Where(d => (null != d)).ToList();
        }

        /// <summary>
        /// Determines if a language is currently being used by the system.
        /// </summary>
        /// <param name="id">the id of language you want to check</param>
        /// <returns>boolean</returns>
        public bool IsLocaleUsed(int id)
        {
            // The try/finally writes the end-of-method log entry even when the data layer throws.
            Log.WriteStartMethod();
            try
            {
                return Dal.IsLocaleUsed(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Finds out if the locale is a fallback locale
        /// </summary>
        /// <param name="id">Id to check</param>
        /// <returns>True if the locale is a fallback locale</returns>
        public bool IsFallbackLocale(int id)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.IsFallbackLocale(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Determines what language is currently requested.
        /// </summary>
        /// <param name="request">The reference to the HttpRequest object</param>
        /// <param name="cookie">The cookie that stores the user's last requested language</param>
        /// <param name="workAreaOperationMode">Work Area site-specific operation mode</param>
        /// <param name="data">Locale information - data to save (null to stop Locale detection without impact)</param>
        /// <returns>The requested locale id, or -1 if none was determined</returns>
        public int GetRequestedLanguageId(HttpRequest request, HttpCookie cookie, bool workAreaOperationMode, out LocaleData data)
        {
            // storage to prevent from multiple calls
            data = HttpContext.Current.Items["EkRequestedLocale"] as LocaleData;
            // Per-request cache: once a locale has been resolved and stored under this key,
            // repeated calls in the same request return its Id without rerunning strategies or
            // detection. A result of 0 or -1 from a LangType or cookie value stores null, so those
            // results are recomputed on each call.
            if (data != null)
            {
                return data.Id;
            }

            // Strategies are consulted only outside work-area mode; in work-area mode detection
            // starts directly with the query string.
            if (!workAreaOperationMode)
            {
                string cancellationMessage = string.Empty;
                // A cancelled event with a message becomes an exception for the caller. A
                // cancellation without a message, or a strategy that supplied a locale, skips
                // built-in detection and returns that locale's Id or -1.
                if (!DetermineRequestedLocale(request, cookie, out data, out cancellationMessage))
                {
                    if (!string.IsNullOrEmpty(cancellationMessage))
                    {
                        throw new Exception(cancellationMessage);
                    }
                    //else; return the locale provided by the events
                    if (data != null)
                    {
                        HttpContext.Current.Items["EkRequestedLocale"] = data;
                        return data.Id;
                    }
                    return -1;
                }
            }

            // Every built-in step below runs inside one try whose catch swallows all exceptions,
            // so a failing step ends detection and falls through with whatever data holds at that
            // point.
            try
            {
                int languageId = 0;
                string langVal;

                #region querystring LangType (int)
                // LangType must be an integer: a positive value is used only if it names an
                // enabled locale, and 0 or -1 are returned as is; anything else falls through to
                // the next source.
                if (data == null)
                {
                    langVal = (request.QueryString["LangType"]);
                    if (ParseAndFindLanguageId(langVal, out languageId, out data))
                    {
                        HttpContext.Current.Items["EkRequestedLocale"] = data;
                        return languageId;
                    }
                }
                #endregion

                #region querystring loc (ln-CT)
                // loc is matched case-insensitively against each enabled locale's Loc, and because
                // the list is ordered by Id descending, the highest matching Id wins.
                if (data == null)
                {
                    langVal = (request.QueryString["loc"]);
                    if (!string.IsNullOrEmpty(langVal))
                    {
                        data = EnabledLanguages.Find(d => string.Equals(d.Loc, langVal, StringComparison.OrdinalIgnoreCase));
                    }
                }
                #endregion

                #region querystring lang (en-US, en-GB)
                if (data == null)
                {
                    langVal = (request.QueryString["lang"]);
                    if (!string.IsNullOrEmpty(langVal))
                    {
                        // The lang value is first matched exactly against XmlLang, taking the
                        // highest Id among the matches.
                        data = EnabledLanguages.FindAll(d => string.Equals(d.XmlLang, langVal, StringComparison.OrdinalIgnoreCase))
                            .OrderByDescending(d => d.Id).FirstOrDefault();
                        if (null == data)
                        {
                            try
                            {
                                // With no exact match, the value is normalized through .NET. For
                                // example "en" becomes the specific culture "en-US", whose IETF
                                // tag is retried against XmlLang and then whose LCID is tried,
                                // each time taking the lowest Id. An invalid culture name throws
                                // and is ignored, leaving data null.
                                CultureInfo ci = CultureInfo.CreateSpecificCulture(langVal);
                                langVal = ci.IetfLanguageTag;
                                data = EnabledLanguages.FindAll(d => string.Equals(d.XmlLang, langVal, StringComparison.OrdinalIgnoreCase))
                                    .OrderBy(d => d.Id).FirstOrDefault();
                                if (null == data)
                                {
                                    int lcid = ci.LCID;
                                    data = EnabledLanguages.FindAll(d => d.LCID == lcid).OrderBy(d => d.Id).FirstOrDefault();
                                }
                            }
                            catch { }
                        }
                    }
                }
                #endregion

                #region cookies
                if (data == null && cookie != null)
                {
                    // WorkareaLanguage is read only in work-area mode; if it is missing or
                    // unusable, SiteLanguage is tried next in either mode.
                    if (workAreaOperationMode)
                    {
                        langVal = (cookie["WorkareaLanguage"]);
                        if (ParseAndFindLanguageId(langVal, out languageId, out data))
                        {
                            HttpContext.Current.Items["EkRequestedLocale"] = data;
                            return languageId;
                        }
                    }

                    if (data == null)
                    {
                        langVal = (cookie["SiteLanguage"]);
                        if (ParseAndFindLanguageId(langVal, out languageId, out data))
                        {
                            HttpContext.Current.Items["EkRequestedLocale"] = data;
                            return languageId;
                        }
                    }
                }
                #endregion

                // The remaining sources run only on the public site, in this order: the host's
                // country-code domain, the browser's language list, then the visitor's country
                // from location data.
                if (data == null && !workAreaOperationMode)
                {
                    data = GetLocaleFromCCTLD(request.Url.Host);
                }

                if (data == null && !workAreaOperationMode)
                {
                    data = GetLocaleFromBrowser(request.UserLanguages);
                }

                if (data == null && !workAreaOperationMode)
                {
                    data = GetLocaleFromIP();
                }
            }
            catch
            {
            }

            // Only a found locale is cached for the request; when every source fails, -1 is
            // returned and nothing is stored.
            if (data != null)
            {
                HttpContext.Current.Items["EkRequestedLocale"] = data;
                return data.Id;
            }
            else
            {
                return -1;
            }
        }

        /// <summary>
        /// Maps the host name's country-code domain to an enabled locale, or returns null when the
        /// host has none or nothing matches.
        /// </summary>
        private LocaleData GetLocaleFromCCTLD(string hostName)
        {
            if (string.IsNullOrEmpty(hostName))
            {
                return null;
            }

            try
            {
                string langVal = string.Empty;
                Match m = Regex.Match(hostName, @"\.[A-Za-z]{2}$");
                if (null != m && 3 == m.Length)
                {
                    string country = m.Value.Substring(1).ToUpper();
                    langVal = GetLanguageTagFromCountryCode(country);
                }
                else
                {
                    // Hosts ending in an ASCII letter or digit, such as "example.com", "localhost"
                    // or an IPv4 address, have no usable two-letter suffix and stop here.
                    if (Regex.IsMatch(hostName, @"[A-Za-z0-9]$"))
                    {
                        return null;
                    }
                    // The two arrays are parallel: a host ending with "." plus the entry at index
                    // i of the first array is given the tag at index i of the second, and the
                    // first matching suffix wins.
                    string[] arab = new string[] { "امارات", "السعودية", "рф", "مصر", "中国", "中國", "香港", "台灣", "台湾" };
                    string[] tags = new string[] { "ar-AE", "ar-SA", "ru-RU", "ar-EG", "zh-CN", "zh-Hant-CN", "zh-HK", "zh-TW", "zh-Hans-TW" };

                    for (int i = 0; i < arab.Length; i++)
                    {
                        if (hostName.EndsWith("." + arab[i]))
                        {
                            langVal = tags[i];
                            break;
                        }
                    }
                }

                // If no suffix matched, the tag is empty and GetLocaleFromLanguageTag returns
                // null.
                return GetLocaleFromLanguageTag(langVal);
            }
            catch (Exception exc)
            {
            }

            return null;
        }

        /// <summary>Determines default language for provided country code</summary>
        /// <param name="countryCode">Two-letter country code</param>
        /// <returns>Language tag</returns>
        private string GetLanguageTagFromCountryCode(string countryCode)
        {
            string languageTag = string.Empty;
            if (!string.IsNullOrEmpty(countryCode))
            {
                try
                {
                    // The CLDR file is read from disk only once per instance. Its path is built
                    // from the application path, so it resolves under the web application's
                    // Localization folder.
                    if (null == defaultLocaleNav)
                    {
                        XPathDocument doc = new XPathDocument(HttpContext.Current.Server.MapPath(RequestInformation.ApplicationPath + "Localization/CLDR/common/supplemental/supplementalData.xml"));
                        defaultLocaleNav = doc.CreateNavigator();
                    }

                    // Internet domain codes and CLDR territory codes can differ, so the first
                    // query finds the territoryCodes entry whose space-separated internet
                    // attribute contains the code. Padding both sides with spaces matches whole
                    // tokens only. If no entry matches, the code is used as the territory
                    // unchanged.
                    if (null != defaultLocaleNav)
                    {
                        //Internet country code to territory code
                        XPathNavigator n = defaultLocaleNav.SelectSingleNode(string.Format("supplementalData/codeMappings/territoryCodes[contains(concat(' ',@internet,' '),' {0} ')]/@type", countryCode));
                        if (n != null)
                        {
                            countryCode = n.Value;
                        }
                        // The first languagePopulation listed under the territory supplies the
                        // language; an unknown territory leaves the result empty.
                        n = defaultLocaleNav.SelectSingleNode(string.Format("supplementalData/territoryInfo/territory[@type='{0}']/languagePopulation[1]/@type", countryCode));
                        if (n != null)
                        {
                            string culture = n.Value;
                            if (!string.IsNullOrEmpty(culture))
                            {
                                // CLDR writes subtags with underscores, so they are converted to
                                // hyphens before the territory is appended. For example, a
                                // language value "de" for territory "DE" gives the input "de-DE"
                                // for LanguageTag.
                                culture = culture.Replace('_', '-');
                                languageTag = (new LanguageTag(culture + "-" + countryCode)).ToString();
                            }
                        }

                    }
                }
                catch (Exception exc)
                {
                }
            }
            // Any exception, such as a missing file or a failed query, is swallowed and yields an
            // empty string.
            return languageTag;
        }

        /// <summary>Lookups and returns locale data based on provided language tag</summary>
        /// <param name="langTag">Language tag to find</param>
        /// <returns>LocaleData object</returns>
        private LocaleData GetLocaleFromLanguageTag(string langTag)
        {
            if (!string.IsNullOrEmpty(langTag))
            {
                try
                {
                    LocaleData localeData = null;
                    // Tries Loc first; the list's Id-descending order makes the highest matching
                    // Id win here.
                    localeData = EnabledLanguages.Find(d => string.Equals(d.Loc, langTag, StringComparison.OrdinalIgnoreCase));
                    if (null != localeData)
                    {
                        return localeData;
                    }
                    // Then tries XmlLang, taking the lowest Id. First throws when nothing matches,
                    // and the catch turns that into a null result.
                    localeData = EnabledLanguages.FindAll(d => string.Equals(d.XmlLang, langTag, StringComparison.OrdinalIgnoreCase))
                        .OrderBy(d => d.Id).First();
                    if (null != localeData)
                    {
                        return localeData;
                    }
                }
                catch (Exception exc)
                {
                }
            }

            return null;
        }

        /// <summary>Determines default language preferred by browser the user is using</summary>
        /// <param name="requestLanguages">Array of languages preferred by the user</param>
        /// <returns>string tag</returns>
        private LocaleData GetLocaleFromBrowser(string[] requestLanguages)
        {
            string lang;
            LocaleData localeData = null;
            int lcid = 0;
            if (null != requestLanguages)
            {
                try
                {
                    // Entries are tried in the order the request supplies them, and the first
                    // entry that maps to any enabled locale wins; q-weights are cut off, not
                    // compared.
                    foreach (string requestLanguage in requestLanguages)
                    {
                        lang = requestLanguage; // "en-US;q=0.9" - "q" values shows user's priority
                        try
                        {
                            // Example: "fr-CA;q=0.8" is reduced to "fr-CA" before matching.
                            int pos = lang.IndexOf(';');
                            if (0 <= pos)
                            {
                                lang = lang.Substring(0, pos);
                            }
                        }
                        catch { }

                        // Each entry is checked against Loc, then XmlLang, then the LCID of the
                        // specific .NET culture for it.
                        localeData = EnabledLanguages.Find(d => string.Equals(d.Loc, lang, StringComparison.OrdinalIgnoreCase));
                        if (null != localeData)
                        {
                            break;
                        }

                        localeData = EnabledLanguages.Find(d => string.Equals(d.XmlLang, lang, StringComparison.OrdinalIgnoreCase));
                        if (null != localeData)
                        {
                            break;
                        }

                        // lcid is reset for each entry. If the name is not a valid culture, lcid
                        // stays 0, so the LCID search then matches only an enabled locale whose
                        // LCID is 0.
                        lcid = 0;
                        try
                        {
                            CultureInfo ci = CultureInfo.CreateSpecificCulture(lang);
                            lcid = ci.LCID;
                        }
                        catch { }
                        localeData = EnabledLanguages.Find(d => d.LCID == lcid);
                        if (null != localeData)
                        {
                            break;
                        }
                    }
                }
                catch (Exception exc)
                {
                }
            }

            // If no entry matched, localeData holds the failed result of the last entry, which is
            // null.
            return localeData;
        }

        private LocaleData GetLocaleFromIP()
        {
            LocaleData localeData = null;
            try
            {
                // The country code from the current user's location data goes through the same
                // CLDR mapping as a domain suffix; missing location data or any exception gives
                // null.
                UserLocationData userLoc = UserContext.GetCurrentUserLocationInfo();
                if (userLoc != null && !string.IsNullOrEmpty(userLoc.CountryCode))
                {
                    string country = userLoc.CountryCode.ToUpper();
                    string languageTag = GetLanguageTagFromCountryCode(country);
                    localeData = GetLocaleFromLanguageTag(languageTag);
                }
            }
            catch (Exception exc)
            {
            }
            return localeData;
        }

        public CultureInfo GetCultureByJallavik(int culture)
        {
            CultureInfo foundCulture = null;
            try
            {
                // The user's culture takes precedence; the culture parameter is consulted only
                // when constructing a culture from UserCulture throws.
                foundCulture = new CultureInfo(RequestInformation.UserCulture);
            }
            catch (Exception exc)
            {
            }

            if (null == foundCulture)
            {
                // Next, the Culture name stored on the locale record with that id is tried; an
                // empty or invalid name is skipped.
                LocaleData localeData = GetItem(culture);
                if (null != localeData && !string.IsNullOrEmpty(localeData.Culture))
                {
                    try
                    {
                        foundCulture = CultureInfo.GetCultureInfo(localeData.Culture);
                    }
                    catch (Exception exc)
                    {
                    }
                }
            }

            if (null == foundCulture)
            {
                // The last resort is the site's default content language. This constructor call is
                // outside any try, so an invalid value here reaches the caller as an exception.
                foundCulture = new CultureInfo(RequestInformation.DefaultContentLanguage);
            }

            return foundCulture;
        }

        /// <summary>
        /// Gets various locales that currently included in .NET framework
        /// </summary>
        /// <returns>List of currently supported locales from .NET framework</returns>
        public List<LocaleData> GetSystemCultures()
        {
            // Builds a LocaleData for each specific .NET culture; nothing is read from or written
            // to the data layer.
            CultureInfo[] cultures = CultureInfo.GetCultures(CultureTypes.AllCultures);
            List<LocaleData> list = new List<LocaleData>();
            foreach (CultureInfo culture in cultures)
            {
                // Neutral cultures and the invariant culture are skipped, so only cultures tied to
                // a region are listed.
                if (0 == (CultureTypes.NeutralCultures & culture.CultureTypes) && (CultureInfo.InvariantCulture.LCID != culture.LCID)) // Ignore neutral cultures
                {
                    string trans = culture.EnglishName;
                    string nativeTrans = culture.NativeName;

                    CultureInfo pci = culture.Parent;
                    int fallback = 0;
                    // Fallback rules: an invariant parent gives 0, a neutral parent is replaced by
                    // a specific culture chosen below, and a specific parent is used directly by
                    // its LCID.
                    if (CultureInfo.InvariantCulture.LCID == pci.LCID)
                    {
                        fallback = 0;
                    }
                    else if (0 != (CultureTypes.NeutralCultures & pci.CultureTypes))
                    {
                        string neutralCultureName;
                        // English cultures fall back to en-GB, except en-GB itself, which falls
                        // back to en-US. The two Chinese script parents map to zh-TW and zh-CN.
                        // Any other neutral parent is turned into .NET's default specific culture
                        // for that tag.
                        switch (pci.IetfLanguageTag)
                        {
                            case "en":
                                neutralCultureName = (culture.IetfLanguageTag == "en-GB") ? "en-US" : "en-GB";
                                break;

                            case "zh-Hant":
                                neutralCultureName = "zh-TW";
                                break;

                            case "zh-Hans":
                                neutralCultureName = "zh-CN";
                                break;

                            default:
                                neutralCultureName = pci.IetfLanguageTag;
                                break;
                        }
                        CultureInfo ci = CultureInfo.CreateSpecificCulture(neutralCultureName);
                        // Example: fr-CA's parent "fr" yields fr-FR, so fr-CA falls back to
                        // fr-FR's LCID. fr-FR itself would point to itself, so it gets 0 instead.
                        if (ci.LCID != culture.LCID)
                        {
                            fallback = ci.LCID;
                        }
                        else
                        {
                            fallback = 0;
                        }
                    }
                    else
                    {
                        fallback = pci.LCID;
                    }
                    bool rtl = culture.TextInfo.IsRightToLeft;
                    // These languages are forced right-to-left whatever TextInfo reports.
                    if ("ps" == culture.TwoLetterISOLanguageName ||
                        "prs" == culture.TwoLetterISOLanguageName ||
                        "ug" == culture.TwoLetterISOLanguageName)
                    {
                        rtl = true;
                    }
                    // XmlLang defaults to the two-letter language code, so de-DE and de-LU both
                    // get "de". The listed regional variants keep their full tag, Chinese cultures
                    // collapse to zh-Hans or zh-Hant by script, and en-GB and en-US get fixed
                    // English and native display names.
                    string xmlLang = culture.TwoLetterISOLanguageName;
                    switch (culture.IetfLanguageTag)
                    {
                        case "de-AT":
                            xmlLang = "de-AT";
                            break;
                        case "de-CH":
                            xmlLang = "de-CH";
                            break;
                        case "en-AU":
                            xmlLang = "en-AU";
                            break;
                        case "en-CA":
                            xmlLang = "en-CA";
                            break;
                        case "en-GB":
                            xmlLang = "en-GB";
                            trans = "English (U.K.)";
                            nativeTrans = trans;
                            break;
                        case "en-US":
                            xmlLang = "en-US";
                            trans = "English (U.S.)";
                            nativeTrans = trans;
                            break;
                        case "es-419":
                            xmlLang = "es-419";
                            break;
                        case "es-US":
                            xmlLang = "es-US";
                            break;
                        case "fr-CA":
                            xmlLang = "fr-CA";
                            break;
                        case "fr-CH":
                            xmlLang = "fr-CH";
                            break;
                        case "nl-BE":
                            xmlLang = "nl-BE";
                            break;
                        case "pt-BR":
                            xmlLang = "pt-BR";
                            break;
                        case "pt-PT":
                            xmlLang = "pt-PT";
                            break;
                        case "zh-Hans":
                        case "zh-CN":
                        case "zh-SG":
                            xmlLang = "zh-Hans";
                            break;
                        case "zh-Hant":
                        case "zh-HK":
                        case "zh-MO":
                        case "zh-TW":
                            xmlLang = "zh-Hant";
                            break;
                    }
                    // The LCID supplies both leading numeric arguments and the IETF tag fills most
                    // string arguments, followed by the computed fallback and the System state.
                    LocaleData localeData = new LocaleData(
                        culture.LCID,
                        culture.LCID,
                        trans,
                        nativeTrans,
                        rtl,
                        culture.IetfLanguageTag,
                        culture.IetfLanguageTag,
                        culture.IetfLanguageTag,
                        xmlLang,
                        culture.IetfLanguageTag,
                        "",
                        "",
                        fallback,
                        LanguageState.System
                    );
                    list.Add(localeData);
                }
            }
            return list;
        }

        /// <summary>
        /// Delegates straight to the data layer, with no permission check, cache clearing or
        /// strategy hooks, unlike Add.
        /// </summary>
        public bool AddEnabled()
        {
            return Dal.AddEnabled();
        }

        /// <summary>
        /// Adds a new locale to the database.
        /// </summary>
        /// <param name="data">The information to be added.</param>
        /// <returns>added locale</returns>
        /// <exception cref="Jallavik.Cms.Common.UnauthorizedException" />
        /// <exception cref="Jallavik.Cms.Common.ServerException" />
        /// <exception cref="Jallavik.Cms.Common.RepositoryException" />
        /// <exception cref="Jallavik.Cms.Common.DataIntegrityException" />
        public LocaleData Add(LocaleData data)
        {
            Log.WriteStartMethod();

            try
            {
                // The EditSettings role check comes first, so a call that fails it changes
                // nothing, not even the cache.
                this.ValidatePermissions(EkEnumeration.CmsRoleIds.EditSettings);
                // The cache is cleared before the write, so it is dropped even if a before-hook
                // stops the call or the data layer fails; the next EnabledLanguages read reloads
                // it.
                ClearCache();

                // Before-hooks run ahead of the write so a strategy can stop it. After-hooks run
                // only if Dal.Add returns normally, and the same instance that was passed in is
                // returned.
                this.OnBeforeAddLocale(data);
                Dal.Add(data);
                this.OnAfterAddLocale(data);
                return data;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates a new locale to the database.
        /// </summary>
        /// <param name="data">The information to be updated.</param>
        /// <returns>Updated locale</returns>
        /// <exception cref="Jallavik.Cms.Common.UnauthorizedException" />
        /// <exception cref="Jallavik.Cms.Common.ServerException" />
        /// <exception cref="Jallavik.Cms.Common.RepositoryException" />
        /// <exception cref="Jallavik.Cms.Common.DataIntegrityException" />
        public LocaleData Update(LocaleData data)
        {
            Log.WriteStartMethod();

            try
            {
                this.ValidatePermissions(EkEnumeration.CmsRoleIds.EditSettings);
                ClearCache();

                // Follows the same sequence as Add: permission check, cache clear, before-hooks,
                // write, after-hooks.
                OnBeforeEditLocale(data);
                Dal.Update(data);
                OnAfterEditLocale(data);
                return data;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes a Locale from the database.
        /// </summary>
        /// <param name="id">ID of the Locale to be deleted.</param>
        /// <exception cref="Jallavik.Cms.Common.UnauthorizedException" />
        /// <exception cref="Jallavik.Cms.Common.ServerException" />
        /// <exception cref="Jallavik.Cms.Common.RepositoryException" />
        /// <exception cref="Jallavik.Cms.Common.DataIntegrityException" />
        public void Delete(int id)
        {
            Log.WriteStartMethod();

            try
            {
                this.ValidatePermissions(EkEnumeration.CmsRoleIds.EditSettings);
                ClearCache();

                // The record is read before deletion so both hooks receive the locale as it stood
                // before Dal.Delete ran.
                LocaleData data = GetItem(id);
                this.OnBeforeDeleteLocale(data);
                Dal.Delete(id);
                this.OnAfterDeleteLocale(data);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves a single Lacole
        /// </summary>
        /// <param name="id">ID of the Locale to get.</param>
        /// <returns>A single instance of LocaleData</returns>
        public LocaleData GetItem(int id)
        {
            Log.WriteStartMethod();

            try
            {
                return Dal.GetItem(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves a collection of LocaleData items that match the Criteria.
        /// </summary>
        /// <param name="criteria">Criteria contains a LocaleProperty and an EkEnumeration.OrderByDirection to sort results.</param>
        /// <returns>List[LocaleData] - Collection of locales returned based on Criteria.</returns>
        public List<LocaleData> GetList(Criteria<LocaleProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return Dal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member: criteria is passed by ref but never reassigned, so callers
        /// get exactly what GetList returns.
        /// </summary>
        List<LocaleData> ILocaleManager.GetListRef(ref Criteria<LocaleProperty> criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Returns the content language for the given content and preferred language
        /// </summary>
        /// <param name="contentId">content id</param>
        /// <param name="preferredLanguageId">preferred language</param>
        /// <returns>the content language</returns>
        public int GetContentLanguage(long contentId, int preferredLanguageId)
        {
            return Dal.GetContentLanguage(contentId, preferredLanguageId);
        }

        /// <summary>
        /// Returns true when lang is a usable language id: either a positive id of an enabled
        /// locale, or one of the special values 0 and -1, which come back with data null.
        /// </summary>
        private bool ParseAndFindLanguageId(string lang, out int languageId, out LocaleData data)
        {
            bool isSet = false;
            languageId = 0;
            data = null;
            int langVal = 0;
            if (!string.IsNullOrEmpty(lang))
            {
                // Whitespace is trimmed before parsing. " 1033 " succeeds only if locale 1033 is
                // enabled, "-1" succeeds with languageId -1, and "-5", "abc" or an empty value
                // return false with languageId 0. Because GetEnabledLocale applies FindLocale's
                // alternatives, "3082" can succeed with languageId 1034 when only 1034 is enabled.
                if (int.TryParse(lang.Trim(), out langVal))
                {
                    if (langVal > 0)
                    {
                        data = GetEnabledLocale(langVal);
                        if (data != null)
                        {
                            languageId = data.Id;
                            isSet = true;
                        }
                    }
                    else if (-1 == langVal || 0 == langVal)
                    {
                        languageId = langVal;
                        isSet = true;
                    }
                }
            }
            return isSet;
        }

        /// <summary>
        /// <para>Fires the DetermineRequestedLocale event for locale strategies.
        /// If the DetermineRequestedLocale event for any locale strategies sets requestedLocale or Cancel to true,
        /// then we will not do the default locale detection</para>
        /// <para>Checks if DetermineRequestedLocale event has been cancelled.</para>
        /// </summary>
        /// <param name="request">The reference to the HttpRequest object</param>
        /// <param name="cookie">The cookie that stores the user's last requested language</param>
        /// <param name="requestedLocale">Modified to the requested locale, if specific operations for particular site are needed</param>
        /// <param name="cancellationMessage">Out parameter contains cancellation message if DetermineRequestedLocale event is being cancelled</param>
        /// <returns>True - discover locale; False - if DetermineRequestedLocale event is being cancelled or requestedLocale is set in strategies.</returns>
        private bool DetermineRequestedLocale(HttpRequest request, HttpCookie cookie, out LocaleData requestedLocale, out string cancellationMessage)
        {
            requestedLocale = null;
            cancellationMessage = string.Empty;
            // One event-args object is shared by all strategies, so a cancellation set by any of
            // them is still visible after the loop.
            CmsEventArgs cmsEventArgs = new CmsEventArgs(-1, RequestInformation);
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                try
                {
                    // requestedLocale is passed by ref, so each strategy sees the previous one's
                    // choice and the last strategy to set it wins. An exception from a strategy is
                    // swallowed and the next strategy still runs.
                    doingStrategy.DetermineRequestedLocale(request, cookie, ref requestedLocale, (ILocaleManager)this, cmsEventArgs);
                }
                catch { }
            }
            // Cancellation is checked only after every strategy has run, and it takes precedence
            // over any locale they supplied; the message is logged and handed back to the caller.
            if (cmsEventArgs.IsCancelled)
            {
                cancellationMessage = cmsEventArgs.CancellationMessage;
                Log.WriteInfo("DetermineRequestedLocale cancelled: " + cmsEventArgs.CancellationMessage);
                return false;
            }
            // True means no strategy intervened and the built-in detection should proceed.
            return null == requestedLocale;
        }

        /// <summary>
        /// Fires the OnBeforeAddLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnBeforeAddLocale(LocaleData locale)
        {
            // A fresh event-args object is made for each strategy, keyed by the locale's Id, so
            // one strategy's flags do not carry over to the next.
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnBeforeAddLocale(locale, cmsEventArgs);
                // GetCurrentMethod names this hook, so CheckCancelAction receives
                // "OnBeforeAddLocale" along with the arguments the strategy just filled in; a
                // later strategy runs only if this call returns normally.
                doingStrategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnAfterAddLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnAfterAddLocale(LocaleData locale)
        {
            // After-hooks skip CheckCancelAction and run once the data layer call has returned.
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnAfterAddLocale(locale, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnBeforeEditLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnBeforeEditLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnBeforeEditLocale(locale, cmsEventArgs);
                doingStrategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnAfterEditLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnAfterEditLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnAfterEditLocale(locale, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnBeforeEnableLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnBeforeEnableLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnBeforeEnableLocale(locale, cmsEventArgs);
                doingStrategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnAfterEnableLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnAfterEnableLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnAfterEnableLocale(locale, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnBeforeDisableLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnBeforeDisableLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnBeforeDisableLocale(locale, cmsEventArgs);
                doingStrategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnAfterDisableLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnAfterDisableLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnAfterDisableLocale(locale, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnBeforeDeleteLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnBeforeDeleteLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnBeforeDeleteLocale(locale, cmsEventArgs);
                doingStrategy.CheckCancelAction(System.Reflection.MethodBase.GetCurrentMethod().Name, cmsEventArgs);
            }
        }

        /// <summary>
        /// Fires the OnAfterDeleteLocale event in locale strategies, if any.
        /// </summary>
        /// <param name="locale">locale info</param>
        protected void OnAfterDeleteLocale(LocaleData locale)
        {
            foreach (LocaleStrategy doingStrategy in this.StrategyList)
            {
                CmsEventArgs cmsEventArgs = new CmsEventArgs(locale.Id, RequestInformation);
                doingStrategy.OnAfterDeleteLocale(locale, cmsEventArgs);
            }
        }
    }
}
