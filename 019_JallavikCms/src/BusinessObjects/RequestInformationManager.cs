/*
 * Builds the EkRequestInformation for the current request. It starts from settings read from
 * configuration and site variables, then adds user identity, language, currency, time zone, device
 * and preview state taken from the ecm cookie, the session and service headers.
 * GetRequestInformation reuses a clone kept in HttpContext.Items while a fingerprint of response
 * cookies and session values is unchanged, and otherwise runs InitializeRequestInformation. Static
 * flags for compliance mode, cookie encoding and multiple domains are set during initialization
 * and steer the static cookie helpers that read and rewrite the ecm or ecmSecure cookie.
 * SetAuthenticationCookie writes those cookies and session entries after a sign-in.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.Diagnostics;
using System.IO;
using System.Net;
using System.Reflection;
using System.ServiceModel;
using System.Text;
using System.Web;
using System.Web.Caching;
using System.Web.Hosting;
using System.Web.Http;
using System.Web.Security;
using System.Web.SessionState;
using Jallavik.Cms.CookieEncryption;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Mobile;
using Jallavik.Cms.Services;
using Jallavik.Cms.Settings;
using Jallavik.Cms.User;

namespace Jallavik.Cms.BusinessObjects
{
	/// <summary>
	/// Contains Request information for CMS
	/// </summary>
	public class RequestInformationManager : IRequestInfoProvider, IRequestInformationManager
	{
        ////
        ////STATIC Variables used for Cookie settings
        ////
		const string CookieName = "ecm";
        /// <summary>
        /// Set from the commerce section's ek_ecom_ComplianceMode only when the constant settings
        /// are rebuilt. Being static, it keeps that value for later requests served from the cached
        /// copy, and it stays false while the section has no entries.
        /// </summary>
        private static bool _complianceMode = false;
	    /// <summary>
	    /// Name of the secure copy of the ecm cookie. SetAuthenticationCookie writes it in
	    /// compliance mode, and GetEcmCookie(true) looks for it only when the plain ecm cookie
	    /// carries a positive user_id.
	    /// </summary>
	    const string SecureCookieName = "ecmSecure";
        /// <summary>
        /// Reassigned from ek_EnableCookieEncryption each time InitializeRequestInformation runs.
        /// While true, cookies are written through SecureCookie.Encode and read through
        /// SecureCookie.Decode, and GetEcmCookie rejects a plain ecm cookie that shows identity
        /// subkeys.
        /// </summary>
        static bool _isCookieEncryptionAllowed;
        /// <summary>
        /// Reassigned from ek_allowMultipleDomain on each initialization. While true, cookies get a
        /// parent-domain Domain and dm subkey, and a session user id of 0 is replaced by the
        /// cookie's user_id.
        /// </summary>
        static bool _isMultidomainAllowed;

		// Caching settings
		private const string HighlightTextKey = "ek_termHighlight";
        /// <summary>
        /// Key read inside the eSyncSettings section rather than from appSettings.
        /// </summary>
        private const string eSyncEnabledKey = "eSyncEnabled";
        /// <summary>
        /// Read as a boolean that defaults to true when missing or not parseable.
        /// </summary>
        private const string EnableRequestCacheConfigKey = "ek_enableRequestCache";
        private const string EnableBusinessAnalyticsEventStorage = "ek_enableBusinessAnalyticsEventStorage";
        private const string EnableBusinessAnalyticsEventReports = "ek_enableBusinessAnalyticsEventReports";
        /// <summary>
        /// Name of the configuration section read as a NameValueCollection by
        /// InitializeRequestInformation, GetDefaultCurrency and
        /// InitializeConstantRequestInformation.
        /// </summary>
        private const string CommerceSectionName = "jallavikCommerce";
        private const string AnalyticsSectionName = "analyticsSettings";
        /// <summary>
        /// Cookie subkey that the default and anonymous cookies set to an empty string.
        /// </summary>
        private const string ContentTypeUrlParam = "ContType";
        private static readonly object padlock = new object();
        /// <summary>
        /// Process-wide cache of appSettings lookups filled by GetConfigString. A missing key is
        /// stored with a null value, so each key reaches ConfigurationManager once and later
        /// lookups return that first result.
        /// </summary>
        private static ConcurrentDictionary<string, string> AppSettings = new ConcurrentDictionary<string, string>();

        /// <summary>
        /// Caution, do not store anything permanent in it. At this is not promised but caution is needed in staging server.
        /// </summary>
        EkRequestInformation _requestInformation;
		/// <summary>
		/// Lets InitEcm run its preview check once per instance, however many times
		/// InitializeRequestInformation calls it.
		/// </summary>
		bool _initExecuted = false;
		/// <summary>
		/// Working language id during initialization; GetQueryLanguage also falls back to it when
		/// the LangType query value is missing or not numeric.
		/// </summary>
		int _contentLanguage;

        /// <summary>
        /// Created on first use by the wurflProvider property and then shared by every instance for
        /// device lookups.
        /// </summary>
        static IDeviceInfoProvider _wurflProvider = null;
        private static readonly object _wurflLock = new object();

        private static IDeviceInfoProvider wurflProvider
        {
            get
            {
                // Checked again inside the lock so two threads arriving together create the
                // provider only once; the outer check avoids taking the lock once the provider
                // exists.
                if (_wurflProvider == null) {
                    lock (_wurflLock)
                    {
                        if (_wurflProvider == null)
                        {
                            _wurflProvider = ObjectFactory.Get<IDeviceInfoProvider>();
                        }
                    }
                }
                return _wurflProvider;
            }
        }

		/// <summary>
		/// Returns Request information.NOTE: may return a stale copy, controlled by EnableRequestCache
		/// </summary>
		/// <returns></returns>
		public EkRequestInformation GetRequestInformation()
		{
            // Stays empty when there is no valid context; then the Items cache is neither read nor
            // written and InitializeRequestInformation runs on every call.
            string cookieStr = "";
            if(EkFunctions.IsContextValid())
            {
                HttpContext context = HttpContext.Current;

                //Create a cookie string for comparison
                StringBuilder cookieBuilder = new StringBuilder();

                // The fingerprint covers cookies already written to the response in this request:
                // name, expiry to the second, path and value. Any SetCookieValue call that changes
                // the response ecm cookie alters the string, so the next call rebuilds instead of
                // reusing the Items copy. Example: changing SiteCurrency from 2 to 3 changes the
                // appended value and misses the cache.
                for (int i = 0; i < context.Response.Cookies.Count; i++)
                {
                    HttpCookie cookie = context.Response.Cookies[i];

                    cookieBuilder.Append(cookie.Name);
                    cookieBuilder.Append(cookie.Expires.Day);
                    cookieBuilder.Append(cookie.Expires.Month);
                    cookieBuilder.Append(cookie.Expires.Year);
                    cookieBuilder.Append(cookie.Expires.Hour);
                    cookieBuilder.Append(cookie.Expires.Minute);
                    cookieBuilder.Append(cookie.Expires.Second);
                    cookieBuilder.Append(cookie.Path);
                    cookieBuilder.Append(cookie.Value);
                }

                // Session values are appended between colon separators in a fixed order. A change
                // in any of them, such as a sign-in storing a new ekuserid, also forces a rebuild.
                if (context.Session != null)
                {
                    cookieBuilder.Append("::");

                    HttpSessionState session = context.Session;

                    object tmp = session["ecmComplianceRequired"];
                    if (tmp != null)
                    {
                        cookieBuilder.Append(tmp);
                    }

                    cookieBuilder.Append(":");

                    tmp = session["ASPNetControlLogin"];
                    if (tmp != null)
                    {
                        // The session value must be a bool here; InitializeRequestInformation
                        // stores one under this key at its end.
                        cookieBuilder.Append((bool)tmp);
                    }

                    cookieBuilder.Append(":");

                    tmp = session["ekuserid"];
                    if (tmp == null)
                    {
                        // A missing id is written as 0, so an absent entry and a stored 0 give the
                        // same fingerprint.
                        tmp = 0;
                    }

                    cookieBuilder.Append(tmp.ToString());

                    cookieBuilder.Append(":");

                    tmp = session["ekuniqueid"];
                    if (tmp == null)
                    {
                        tmp = 0;
                    }

                    cookieBuilder.Append(tmp.ToString());

                    cookieBuilder.Append(":");

                    tmp = session["ekismembershipuser"];
                    if (tmp == null)
                    {
                        tmp = 0;
                    }

                    // Convert.ToInt32 turns the bool stored by SetAuthenticationCookie into 1 or
                    // 0, the same form as the int stored by InitializeRequestInformation, so both
                    // fingerprint alike.
                    cookieBuilder.Append(Convert.ToInt32(tmp));

                    cookieBuilder.Append(":");

                    tmp = session["ekTimeZone"];
                    if (tmp != null)
                    {
                        cookieBuilder.Append(tmp);
                    }
                }

                cookieStr = cookieBuilder.ToString();

                //Test cache for stored information
                if (context.Items.Contains("RequestInformationManager:CookieValues") &&
                    context.Items.Contains("RequestInformationManager:RequestInfoObject"))
                {
                    //We have a cookie value, now compare it
                    string cookieStored = context.Items["RequestInformationManager:CookieValues"] as string;

                    // Reuse needs both Items entries and an exact fingerprint match; a mismatch
                    // falls through to a full rebuild that replaces both entries.
                    if (cookieStored == cookieStr)
                    {
                        //Matches, grab cached value and return it
                        EkRequestInformation cachedRequestInfo = context.Items["RequestInformationManager:RequestInfoObject"] as EkRequestInformation;

                        if (cachedRequestInfo != null)
                        {
                            // The caller gets a clone rather than the instance stored in Items,
                            // and this field points to it so later calls on this instance work on
                            // the same object.
                            _requestInformation = cachedRequestInfo.Clone() as EkRequestInformation;
                            return _requestInformation;
                        }
                    }
                }
            }

            // Reached when there is no context, no stored entry, a changed fingerprint or a stored
            // entry of another type.
            InitializeRequestInformation();

            //Cache values
            if(EkFunctions.IsContextValid())
            {
                IDictionary items = HttpContext.Current.Items;

                //Clear old cache values
                if (items.Contains("RequestInformationManager:CookieValues"))
                {
                    // Both entries are removed first because IDictionary.Add on the Items
                    // collection throws when the key already exists.
                    items.Remove("RequestInformationManager:CookieValues");
                }

                if (items.Contains("RequestInformationManager:RequestInfoObject"))
                {
                    items.Remove("RequestInformationManager:RequestInfoObject");
                }

                //Add new cache values
                items.Add("RequestInformationManager:CookieValues", cookieStr);
                // The stored fingerprint is the one computed before InitializeRequestInformation
                // ran, and the stored object is a clone separate from the one returned.
                items.Add("RequestInformationManager:RequestInfoObject", _requestInformation.Clone());
            }

            return _requestInformation;
		}

        /// <summary>
        /// Initializes the request information & cookie.
        /// </summary>
        void InitializeRequestInformation()
        {
            // Not set to true anywhere in this method, so the block guarded by !StagingServer runs
            // on every call.
            bool StagingServer = false;
            int windowDimension = 0;
            int theUserId = 0;
            bool isWorkAreaUrl = false;
            bool isLogout = false;
            // Fallback currency id used when the commerce section is missing or empty. It is
            // replaced by the section's ek_ecom_DefaultCurrencyId when the section has entries.
            int default_currency_id = 840;
            bool isCurrencyAlreadyUpdated = false;
            // Still 0 when the forced-logout test below compares it with CallerId; it is filled
            // from the cookie only later.
            long UserId = 0;
            int SessionCurrency;
            bool IsASPNetControlLogin = false;
            bool secureRequest = false;
            try
            {
                string cTimeZone;
                int userCulture;
                NameValueCollection commerce_settings = new NameValueCollection();

                // Convert.ToInt32 of a missing key gives 0. A commerce section that has entries
                // but no ek_ecom_DefaultCurrencyId therefore sets the default currency id to 0
                // rather than keeping 840.
                commerce_settings = (NameValueCollection)ConfigurationManager.GetSection(CommerceSectionName);
                if (commerce_settings != null && commerce_settings.Count > 0)
                {
                    default_currency_id = Convert.ToInt32(commerce_settings["ek_ecom_DefaultCurrencyId"]);
                }

                if (!StagingServer)
                {
                    // Both flags are static and read by the static cookie helpers, so they are
                    // refreshed here before any cookie is read or written in this request.
                    _isMultidomainAllowed = GetConfigBoolean("ek_allowMultipleDomain", false);
                    _isCookieEncryptionAllowed = GetConfigBoolean("ek_EnableCookieEncryption", false);
                    EkRequestInformation state = null;
                    if (HttpContext.Current != null)
                    {
                        // Computed once here and reused below to decide whether culture and
                        // preview come from the plain cookie.
                        secureRequest = IsSecureRequestOrComplianceUser();

                        // The session copy is used only with in-process session state. With other
                        // modes the object is rebuilt on each request and nothing is stored in the
                        // session.
                        if (HttpContext.Current.Session != null && HttpContext.Current.Session.Mode == SessionStateMode.InProc && HttpContext.Current.Session != null) 
                        {
                            state = (EkRequestInformation)HttpContext.Current.Session["EkRequestInformation"];
                        }
                    }

                    // A session copy is reused only when it is not marked dirty.
                    // SetAuthenticationCookie sets IsDirty on the object it is given, which forces
                    // this rebuild path when that object is the one read back.
                    if (state != null && !state.IsDirty)
                    {
                        // Cloned so this request works on its own object. The currency id kept in
                        // its commerce settings replaces the configured default for the rest of
                        // this call.
                        this._requestInformation = state.Clone() as EkRequestInformation;
                        default_currency_id = this._requestInformation.CommerceSettings.CurrencyId;
                        // Device data depends on the current user agent and cookies, so it is
                        // loaded again even when everything else comes from the session.
                        if (EkFunctions.IsContextValid() && _requestInformation.IsDeviceDetectionEnabled)
                        {
                            LoadDeviceInfomation();
                        }
                    }
                    else
                    {
                        Hashtable currencyHash = new Hashtable();
                        // A first visit with no ecm cookie gets a default cookie in the response,
                        // with the currency read by GetDefaultCurrency. The object created here is
                        // then replaced by a clone of the cached constant settings, so only the
                        // local default_currency_id keeps that currency.
                        if (EkFunctions.IsContextValid() && GetEcmCookie() == null)
                        {
                            _requestInformation = new EkRequestInformation();
                        	// Add Cookie with Defaults
                            _requestInformation.DefaultCurrency = GetDefaultCurrency();
                            default_currency_id = _requestInformation.DefaultCurrency;
                            AddCookieWithDefaults();
                            GetEcmCookie();
                        }

                		// initialize variables with constants
						this._requestInformation = this.InitializeConstantRequestInformation();
                        string AuthenticationProtocol = _requestInformation.ActiveDirectorySettings.AuthenticationProtocol;
						string HostSSLPort = _requestInformation.HostSSLPort;
						bool HttpsProtocol = (_requestInformation.HttpsProtocol == "on");
						bool RedirectorOn = _requestInformation.RedirectorOn;
						string RedirectorManExt = _requestInformation.RedirectorManExt;
						string Version = _requestInformation.Version;
						string BuildNumber = _requestInformation.BuildNumber;
						string ServicePack = _requestInformation.ServicePack;
						string AppName = _requestInformation.AppName;
						string XmlPath = _requestInformation.XmlPath;
						string SitePathSetting = _requestInformation.SitePath;
						string WorkAreaDir = _requestInformation.WorkAreaDir;
						string ApplicationPath = _requestInformation.ApplicationPath;
						string AssetPath = _requestInformation.AssetPath;
						string WidgetsPath = _requestInformation.WidgetsPath;
						string AppImgPath = _requestInformation.AppImgPath;
		        		string AppXSLTPath = _requestInformation.AppXSLTPath;
        				bool IsDeviceDetection = _requestInformation.IsDeviceDetectionEnabled;

						// Site variables from the database fill the staging, Active Directory,
						// membership, messaging and system email settings below.
						ISite siteObj = ObjectFactory.GetSite(_requestInformation);

                        // Site variables are read only when the Jallavik.DbConnection connection
                        // string exists. Otherwise currencyHash stays an empty table and these
                        // settings keep their configured values.
                        if (System.Configuration.ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"] != null)
                        {
	                    	currencyHash = (Hashtable)siteObj.GetSiteVariableDictionary();
                            // GetBoolValue accepts a bool, "0", "1" or a parseable boolean string.
                            // The entries read without a ContainsKey check, including
                            // ADAutoUserAddType, must be present: a missing one makes GetBoolValue
                            // or the unboxing cast throw, and the outer catch logs and rethrows.
                            _requestInformation.IsStaging = GetBoolValue(currencyHash["AsynchStaging"]);
    						_requestInformation.ActiveDirectorySettings.Authentication = GetBoolValue(currencyHash["ADAuthentication"]);
    						_requestInformation.ActiveDirectorySettings.Integration = GetBoolValue(currencyHash["ADIntegration"]);
    						_requestInformation.ActiveDirectorySettings.AutoUserAdd = GetBoolValue(currencyHash["ADAutoUserAdd"]);
    						_requestInformation.ActiveDirectorySettings.AutoUserAddType = (EkEnumeration.AutoAddUserTypes)currencyHash["ADAutoUserAddType"];
    						_requestInformation.ActiveDirectorySettings.AutoUserToGroup = GetBoolValue(currencyHash["ADAutoUserToGroup"]);
    						if (currencyHash.ContainsKey("MembershipEditValid"))
    						{
    							_requestInformation.AllowMembershipEdit = GetBoolValue(currencyHash["MembershipEditValid"]);
    						}

    						if (currencyHash.ContainsKey("EnableMessaging"))
    						{
    							_requestInformation.EnableMessaging = GetBoolValue(currencyHash["EnableMessaging"]);
    						}

    						if (currencyHash.ContainsKey("SystemEmail"))
    						{
    							_requestInformation.SystemEmail = currencyHash["SystemEmail"].ToString();
    						}
                        }

						if (HttpContext.Current != null)
						{
							// Physical paths come from the request when there is one, and
							// otherwise from the static MapPath, which also handles service calls.
							_requestInformation.PhysicalSitePath = HttpContext.Current.Request.MapPath(SitePathSetting);
							_requestInformation.PhysicalAppPath = HttpContext.Current.Request.MapPath(ApplicationPath);
						}
						else
						{
							_requestInformation.PhysicalSitePath = MapPath(SitePathSetting);
							_requestInformation.PhysicalAppPath = MapPath(ApplicationPath);
						}
						if (IsDeviceDetection && EkFunctions.IsContextValid())
						{
							LoadDeviceInfomation();
						}

        				// Both start at the configured default language; the cookie branch below
        				// may replace them with the locale parser's choice.
        				userCulture = this._requestInformation.DefaultContentLanguage;
        				this._contentLanguage = this._requestInformation.DefaultContentLanguage;
                        // When the configured default currency is set and differs from the site
                        // variable Currency, the site record is updated. Example: default 3 and
                        // site Currency 2 calls UpdateSiteCurrency(3) and sets
                        // isCurrencyAlreadyUpdated, which later forces the SiteCurrency cookie
                        // value. A failed update is logged and initialization continues. The site
                        // variable must be a boxed int for the cast.
                        if (this._requestInformation.DefaultCurrency > 0 && currencyHash != null && currencyHash["Currency"] != null && this._requestInformation.DefaultCurrency != (int)currencyHash["Currency"])
                        {
							try
							{
								siteObj.UpdateSiteCurrency(this._requestInformation.DefaultCurrency);
                                isCurrencyAlreadyUpdated = true;
							}
							catch (Exception ex)
							{
								EkException.LogException(ex);
							}
        				}

                        // CurrencyId takes the local id (the commerce section value, 840, or the
                        // value set for a first visit), while DefaultCurrencyId takes the
                        // configured DefaultCurrency.
                        this._requestInformation.CommerceSettings.CurrencyId = default_currency_id;
                        this._requestInformation.CommerceSettings.DefaultCurrencyId = this._requestInformation.DefaultCurrency;

						if ((HttpContext.Current != null && HttpContext.Current.Session != null && HttpContext.Current.Session.Mode == SessionStateMode.InProc && HttpContext.Current.Session != null))
						{
							// A clone is stored so later requests in this session can skip the
							// rebuild until it is marked dirty.
							HttpContext.Current.Session["EkRequestInformation"] = this._requestInformation.Clone();
						}
					}
                }
				// Everything from here runs whether the object came from the session or was
				// rebuilt, as long as an HttpContext exists.
				if (HttpContext.Current != null)
				{
					this._requestInformation.HostUrl = HttpContext.Current.Request.Url.Host;
					this._requestInformation.HostPort = HttpContext.Current.Request.Url.Port.ToString();
					this._requestInformation.BrowserType = HttpContext.Current.Request.Browser.Type;
					// A work-area request needs a non-empty application path that differs from the
					// site path and appears case-insensitively in the URL, with none of the five
					// listed page names present. Example: with site path "/" and application path
					// "/WorkArea/", ".../WorkArea/content.aspx" is true and
					// ".../WorkArea/showcontent.aspx" is false.
					isWorkAreaUrl = this._requestInformation.ApplicationPath.Length > 0 && this._requestInformation.ApplicationPath != this._requestInformation.SitePath && HttpContext.Current.Request.Url.ToString().ToLower().IndexOf(this._requestInformation.ApplicationPath.ToLower()) != -1 && HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("poll.aspx") == -1 & HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("linkit.aspx") == -1 & HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("downloadasset.aspx") == -1 & HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("workareatest.aspx") == -1 & HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("showcontent.aspx") == -1;
					// Logout is detected only by this exact query fragment in the lower-cased URL.
					isLogout = (HttpContext.Current.Request != null && HttpContext.Current.Request.Url.ToString().ToLower().IndexOf("login.aspx?action=logout&i=19069") != -1);
					this._requestInformation.WorkAreaOperationMode = isWorkAreaUrl;
					if (HttpContext.Current != null && HttpContext.Current.Session != null)
					{
						// The flag saved in the session at the end of an earlier request decides
						// whether the forms-authentication check below applies.
						IsASPNetControlLogin = (HttpContext.Current.Session["ASPNetControlLogin"] != null && (bool)HttpContext.Current.Session["ASPNetControlLogin"]);
					}
					// Check if tellaraLoggedIn flag is set in order to determine
					// if the login is authenticated at the web server level
					// Otherwise force logout
					if (IsASPNetControlLogin && EkFunctions.IsContextValid() && HttpContext.Current.Request.Cookies.Get(FormsAuthentication.FormsCookieName) == null && UserId != this._requestInformation.CallerId)
					{
						// Because UserId is still 0 here, this forced logout needs a non-zero
						// CallerId, such as a session copy from a signed-in request carries,
						// together with a missing forms cookie.
						isLogout = true;
					}

					// Returns ecmSecure when compliance mode and a secure request or compliance
					// user both apply, otherwise ecm; null when no cookie fits this host.
					HttpCookie cookObj = GetEcmCookie();
					// Skipped only when compliance mode and a secure request apply, no secure
					// cookie is found, yet a plain ecm cookie exists. In that case neither the
					// user load nor the anonymous reset happens, and only culture and preview are
					// read from the plain cookie below.
					if (cookObj != null || !_complianceMode || !secureRequest || GetEcmCookie(false) == null)
					{
						// The cookie is used for identity only when it has subkeys, this is not a
						// logout, and its new_site matches the configured site path ignoring case.
						// Otherwise the else branch resets the visitor to anonymous with a fresh
						// cookie.
						if (cookObj != null && cookObj.HasKeys && !isLogout && GetCookieValue(cookObj, "new_site").ToLower() == this._requestInformation.SitePath.ToLower())
						{
							// set commerce settings first=================
							this._requestInformation.CommerceSettings.SecureCookie = cookObj.Secure;
							// Convert.ToInt64 and Convert.ToInt32 turn a missing subkey into 0,
							// which reads as an anonymous visitor.
							UserId = Convert.ToInt64(GetCookieValue(cookObj, "user_id"));
							cookObj.HttpOnly = this._requestInformation.HttpOnly;
							theUserId = Convert.ToInt32(GetCookieValue(cookObj, "unique_id"));

                            // A cookie naming the internal admin id is treated as anonymous, so
                            // the cookie cannot select that account.
                            if (UserId == EkConstants.InternalAdmin)
                            {
                                UserId = 0;
                            }

                            // A user that this session has not signed in is taken from the cookie only with the
                            // sign-in number or authentication token that the user's sign-in stored, as the site's
                            // permission check asks; else the visitor stays anonymous.
                            object signedInUserId = EkFunctions.IsContextValid() && HttpContext.Current.Session != null ? HttpContext.Current.Session["ekuserid"] : null;
                            // The check is skipped when the session already holds a user id; with
                            // multiple domains allowed, a session id of 0 counts as not signed in.
                            // Example: cookie user 42 with unique_id 7 and no session id is kept
                            // only if the stored sign-in number is "7" or the cookie's token
                            // belongs to user 42.
                            if (UserId != 0 && (signedInUserId == null || (signedInUserId is long && ((long)signedInUserId) == 0 && _isMultidomainAllowed)) && !IsSignInStored(UserId, theUserId, GetCookieValue(cookObj, "AuthenticationToken")))
                            {
                                UserId = 0;
                                theUserId = 0;
                            }

                            // first, note that we are in RInfoMgr.InitializeRequestInformation()
							// second, figure out if this is a read-only situation or a true users-cookie load...
							if (EkFunctions.IsContextValid() && HttpContext.Current.Session != null)
							{
								// Session values take precedence over the cookie for both ids.
								// With multiple domains allowed, a session value of 0 is replaced
								// by the cookie's own value, and missing or zero session entries
								// are filled from the resolved ids further down.
								if (UserId != EkConstants.InternalAdmin && UserId != 0)
								{
									object sessionUserId = HttpContext.Current.Session["ekuserid"];

									if (sessionUserId is long && ((long)sessionUserId) == 0 && _isMultidomainAllowed)
									{
										sessionUserId = Convert.ToInt64(GetCookieValue(cookObj, "user_id"));
									}

									UserId = sessionUserId != null ? Convert.ToInt64(sessionUserId) : UserId;
								}

								if (theUserId != 0)
								{
									object sessionUniqueId = HttpContext.Current.Session["ekuniqueid"];

									if (sessionUniqueId is long && ((long)sessionUniqueId) == 0 && _isMultidomainAllowed)
									{
										sessionUniqueId = Convert.ToInt64(GetCookieValue(cookObj, "unique_id"));
									}
									// A session value whose text is empty keeps the unique id
									// taken from the cookie.
									theUserId = sessionUniqueId != null && !string.IsNullOrEmpty(sessionUniqueId.ToString()) ? Convert.ToInt32(sessionUniqueId) : theUserId;
								}

								object ekIsMemberObject = HttpContext.Current.Session["ekismembershipuser"];
								// The session's membership flag wins over the cookie: a mismatch
								// rewrites the cookie subkey and reloads the cookie so later reads
								// in this method see the new value.
								if (ekIsMemberObject != null && Convert.ToInt32(GetCookieValue(cookObj, "isMembershipUser")) != Convert.ToInt32(ekIsMemberObject))
								{
									SetCookieValue("isMembershipUser", Convert.ToInt32(ekIsMemberObject).ToString());
									cookObj = GetEcmCookie();
								}

								// Seeds the session from the cookie, as an int, when the session
								// has no membership flag yet.
								if (HttpContext.Current.Session["ekismembershipuser"] == null)
								{
									HttpContext.Current.Session["ekismembershipuser"] = Convert.ToInt32(GetCookieValue(cookObj, "isMembershipUser"));
								}

								// A stored "0" counts as empty, so an anonymous session picks up
								// the id once the cookie holds a verified user.
								if (HttpContext.Current.Session["ekuserid"] == null || HttpContext.Current.Session["ekuserid"].ToString() == "0")
								{
									HttpContext.Current.Session["ekuserid"] = UserId;
								}

								if (HttpContext.Current.Session["ekuniqueid"] == null || HttpContext.Current.Session["ekuniqueid"].ToString() == "0")
								{
									HttpContext.Current.Session["ekuniqueid"] = theUserId;
								}
							}

							windowDimension = 900;
							int.TryParse(GetCookieValue(cookObj, "wwidth"), out windowDimension);
							if ((windowDimension < 500 | windowDimension > 1600))
							{
								windowDimension = 900;
							}

							// The username subkey is taken as stored; SetAuthenticationCookie
							// writes it URL-encoded.
							string UserFullName = GetCookieValue(cookObj, "username");
							this._requestInformation.LoggedInUsername = UserFullName;

							windowDimension = 600;
							int.TryParse(GetCookieValue(cookObj, "wheight"), out windowDimension);
							if ((windowDimension < 400 | windowDimension > 1280))
							{
								windowDimension = 600;
							}

							// site_id holds the site path and sign-in number joined by a comma, as
							// SetAuthenticationCookie writes it. Dashes become commas, and "0" or
							// "/,0" become "-1". Example: "/,12" stays as it is, "/,0" becomes
							// "-1".
							string CookieSite = GetCookieValue(cookObj, "site_id");

							// With encoding enabled, a raw request cookie that still shows user_id
							// in plain form gets CookieSite "-1", which also suppresses the
							// authentication token below.
							if (_isCookieEncryptionAllowed && HttpContext.Current.Request.Cookies[CookieName]["user_id"] != null)
							{
								CookieSite = "-1";
							}

							if (CookieSite.Contains("-"))
							{
								CookieSite = CookieSite.Replace("-", ",");
							}
							if (CookieSite == "0" || CookieSite == "/,0")
							{
								CookieSite = "-1";
							}

							int visitorTheme;
							int.TryParse(GetCookieValue(cookObj, "theme"), out visitorTheme);

							// The locale parser decides the content language. An exception is
							// logged as LocaleParserException, and a result of 0, whether from
							// failure or from the parser, falls back to the default language.
							this._contentLanguage = 0;

                            try
                            {
                                this._contentLanguage = ObjectFactory.GetLocaleParser().getSelectedLanguageId();
                            }
                            catch (Exception ex)
                            {
                                EkException.LogException(new LocaleParserException(ex.Message));
                            }
                            finally
                            {
                                if (_contentLanguage == 0)
                                {
                                    this._contentLanguage = this._requestInformation.DefaultContentLanguage;
                                }
                            }

							// The chosen language is written back to the cookie only outside the
							// work area; work-area requests take their language from
							// LastValidLanguageID further down.
							if (! isWorkAreaUrl)
							{
								SetCookieValue("SiteLanguage", _contentLanguage.ToString());
								cookObj = GetEcmCookie();
							}

							userCulture = this._contentLanguage;

                            // The cookie currency is rewritten when the site currency was just
                            // updated or the query has a numeric CurrencyType. Example: default 2,
                            // CurrencyType=3, cookie SiteCurrency 2: the cookie becomes 3 and the
                            // commerce fields are filled from currency 2. The next step then reads
                            // 3 from the cookie, and the later check refreshes the fields from
                            // currency 3.
                            if (isCurrencyAlreadyUpdated || (HttpContext.Current.Request.QueryString["CurrencyType"] != null && EkFunctions.IsNumeric(HttpContext.Current.Request.QueryString["CurrencyType"])))
							{
                                SessionCurrency = 0;

                                if (isCurrencyAlreadyUpdated)
                                {
                                    SessionCurrency = default_currency_id;
                                }
                                else
                                {
                                    SessionCurrency = Convert.ToInt32(HttpContext.Current.Request.QueryString["CurrencyType"]);
                                }

                                if (Convert.ToInt32(GetCookieValue(cookObj, "SiteCurrency")) != SessionCurrency || default_currency_id != SessionCurrency)
								{
									SetCookieValue("SiteCurrency", (SessionCurrency).ToString());
									cookObj = GetEcmCookie();
                                    CurrencyData theCurrency = GetCurrencyById(default_currency_id, this._requestInformation);
                                    this._requestInformation.CommerceSettings.CurrencyAlphaISO = theCurrency.AlphaIsoCode;
                                    this._requestInformation.CommerceSettings.CurrencyId = theCurrency.Id;
                                    this._requestInformation.CommerceSettings.CurrencyCultureCode = theCurrency.CultureCode;
								}
							}
							
                            // A non-zero SiteCurrency in the cookie overrides the configured
                            // default for the rest of the method; a missing subkey converts to 0
                            // and leaves it unchanged.
                            if (Convert.ToInt32(GetCookieValue(cookObj, "SiteCurrency")) != 0)
							{
								default_currency_id = Convert.ToInt32(GetCookieValue(cookObj, "SiteCurrency"));
							}

                            UserContext.GetReferrer();                            

							// CallerId and UserId both take the resolved id, so a rejected or
							// anonymous cookie leaves the caller at 0 and triggers ClearIsAdmin
							// later.
							this._requestInformation.CallerId = UserId;
							this._requestInformation.UserId = UserId;
							this._requestInformation.UniqueId = theUserId;
							this._requestInformation.CookieSite = CookieSite;
                            // The authentication token is carried only when CookieSite is not
                            // "-1"; anonymous cookies and those rejected under encoding get none.
                            if (this._requestInformation.CookieSite != "-1")
                            {
                                this._requestInformation.AuthenticationToken = ecmCookie("AuthenticationToken");
                            }

                            int tempInt = 0;
                            // A missing or non-numeric value parses to 0.
                            int.TryParse(GetCookieValue(cookObj, "isMembershipUser"), out tempInt);
                            this._requestInformation.IsMembershipUser = tempInt;

                            if (!string.IsNullOrEmpty(GetCookieValue(cookObj, "editoroptions")))
                            {
                                // Enum.Parse accepts a member name or a number; any other text
                                // throws, and the outer catch logs and rethrows.
                                this._requestInformation.UserEditorType = (EkEnumeration.UserEditorType)Enum.Parse(typeof(EkEnumeration.UserEditorType), GetCookieValue(cookObj, "editoroptions"));
                            }

                            if (isWorkAreaUrl)
                            {
                                // In the work area the language comes from LastValidLanguageID; a
                                // missing or non-numeric value leaves _contentLanguage at 0, which
                                // becomes ContentLanguage.
                                int.TryParse(GetCookieValue("LastValidLanguageID"), out _contentLanguage);
                            }

                            this._requestInformation.ContentLanguage = this._contentLanguage;
                            // OriginalLanguageId keeps the locale parser's choice even when the
                            // work area replaced ContentLanguage.
                            this._requestInformation.OriginalLanguageId = userCulture;

                            // Keeps the commerce fields in step with the final currency id. A
                            // difference rewrites the cookie and loads the currency through
                            // GetCurrencyById; otherwise only the id is copied.
                            if (this._requestInformation.CommerceSettings.CurrencyId != default_currency_id)
							{
								SetCookieValue("SiteCurrency", default_currency_id.ToString());
								cookObj = GetEcmCookie();
                                CurrencyData theCurrency = GetCurrencyById(default_currency_id, this._requestInformation);
                                this._requestInformation.CommerceSettings.CurrencyAlphaISO = theCurrency.AlphaIsoCode;
                                this._requestInformation.CommerceSettings.CurrencyId = theCurrency.Id;
                                this._requestInformation.CommerceSettings.CurrencyCultureCode = theCurrency.CultureCode;
							}
                            else
                            {
                                this._requestInformation.CommerceSettings.CurrencyId = default_currency_id;
                            }

                            //If session timezone exists, use it, otherwise, lookup from user if a proper user is set
                            cTimeZone = GetCookieValue(cookObj, "ekTimeZone");
                            // Time zone order: first a cookie value that is neither empty nor
                            // "-1", then the session, then the signed-in user's stored zone. That
                            // stored zone is written to both cookie and session, so later requests
                            // stop at the first or second step.
                            if (!string.IsNullOrEmpty(cTimeZone) && cTimeZone != "-1")
                            {
                                this._requestInformation.UserTimeZone = cTimeZone;
                            }
                            else if (EkFunctions.IsContextValid() && HttpContext.Current.Session != null && HttpContext.Current.Session["ekTimeZone"] != null)
                            {
                                this._requestInformation.UserTimeZone = Convert.ToString(HttpContext.Current.Session["ekTimeZone"]);
                            }
                            else if (UserId > 0)
                            {
                                IUser userService = ObjectFactory.GetUser(this._requestInformation);
                                Jallavik.Cms.Common.TimeZoneInfo ui = userService.GetUserTimeZone(UserId);   //sets up a stub for easy repeated use
                                if (ui != null)
                                {
                                    this._requestInformation.UserTimeZone = ui.StandardName;
                                    SetCookieValue("ekTimeZone", this._requestInformation.UserTimeZone);
                                    cookObj = GetEcmCookie();

                                    if (EkFunctions.IsContextValid() && HttpContext.Current.Session != null)
                                    {
                                        HttpContext.Current.Session.Add("ekTimeZone", this._requestInformation.UserTimeZone);
                                    }
                                }
                            }

							// A non-empty forms-authentication cookie for a known user marks this
							// as a control login. The flag is saved in the session at the end and
							// enables the forced-logout check on later requests.
							if (! IsASPNetControlLogin && EkFunctions.IsContextValid() && HttpContext.Current.Request.Cookies.Get(FormsAuthentication.FormsCookieName) != null && ! string.IsNullOrEmpty(HttpContext.Current.Request.Cookies.Get(FormsAuthentication.FormsCookieName).Value) & UserId > 0)
							{
								IsASPNetControlLogin = true;
							}

                            // With multiple domains allowed, the dm subkey is set to ek_UseDomain
                            // when configured, else to the parent domain. Example: host "a.b.c"
                            // gives ".b.c", host "b.c" gives ".b.c", and a host without a dot
                            // leaves dm unchanged.
                            if (_isMultidomainAllowed)
                            {
                                if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_UseDomain"]))
                                {
                                    SetCookieValue("dm", ConfigurationManager.AppSettings["ek_UseDomain"]);
                                }
                                else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length > 2)
                                {
                                    SetCookieValue("dm", HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf(".")));
                                }
                                else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length == 2)
                                {
                                    SetCookieValue("dm", "." + HttpContext.Current.Request.Url.Host);
                                }

                                cookObj = GetEcmCookie();
                            }
						}
						else
						{ // no cookies
                            // Anonymous path: any remembered username and user data are cleared. A
                            // fresh cookie with zero ids and the default language and currencies
                            // then replaces the response ecm cookie.
                            if (!string.IsNullOrEmpty(UserContext.CurrentUsername))
                            {
                                UserContext.CurrentUsername = string.Empty;
                                if (HttpContext.Current != null && HttpContext.Current.Session != null)
                                {
                                    UserContext.ClearData();
                                }
                            }

							cookObj = new HttpCookie(CookieName);
                            SetSameSiteAttribute(cookObj, "Lax");
							this._requestInformation.CallerId = 0;
							this._requestInformation.UserId = 0;
							cookObj.Values["user_id"] = "0";
							cookObj.Values["isMembershipUser"] = "0";
							cookObj.Values["site_id"] = "";
							cookObj.Values["username"] = "";
							cookObj.Values["new_site"] = this._requestInformation.SitePath;
							cookObj.Values["unique_id"] = System.Convert.ToString(0);
							cookObj.Values["site_preview"] = "0";
							cookObj.Values["langvalue"] = "0";

							cookObj.Values["DefaultLanguage"] = this._requestInformation.DefaultContentLanguage.ToString();
							cookObj.Values["NavLanguage"] = this._requestInformation.DefaultContentLanguage.ToString();
							cookObj.Values["LastValidLanguageID"] = this._requestInformation.DefaultContentLanguage.ToString();
							cookObj.Values["DefaultCurrency"] = this._requestInformation.CommerceSettings.DefaultCurrencyId.ToString();
							cookObj.Values["SiteCurrency"] = this._requestInformation.CommerceSettings.CurrencyId.ToString();
							cookObj.Values[ContentTypeUrlParam] = "";

							// Unlike AddCookieWithDefaults, which uses the default content
							// language, this path writes a fixed UserCulture literal.
							cookObj.Values["UserCulture"] = "1033";

							// Same domain rule as the signed-in path, but here the cookie's Domain
							// is also set. A host without a dot, or a single-domain setup, stores
							// the bare host in dm, which GetEcmCookie later checks against the
							// host.
							if (_isMultidomainAllowed)
							{
								if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_UseDomain"]))
								{
									cookObj.Values["dm"] = ConfigurationManager.AppSettings["ek_UseDomain"];
                                    cookObj.Domain = ConfigurationManager.AppSettings["ek_UseDomain"];
								}
								else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length > 2)
								{
									cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf("."));
                                    cookObj.Domain = HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf("."));
								}
								else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length == 2)
								{
									cookObj.Values["dm"] = "." + HttpContext.Current.Request.Url.Host;
                                    cookObj.Domain = "." + HttpContext.Current.Request.Url.Host;
								}
								else
								{
									cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host;
								}
							}
							else
							{
								cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host;
							}

							//Need to figure out if it is Content multilingual's on for the site.
							//  If it is, then set the default language
							if ((HttpContext.Current.Request.QueryString["LangType"] != null))
							{
								// A non-empty LangType sets the language through GetQueryLanguage.
								// A present but empty LangType leaves ContentLanguage and
								// OriginalLanguageId as they were, and no SiteLanguage subkey is
								// written.
								if (!string.IsNullOrEmpty(HttpContext.Current.Request.QueryString["LangType"].ToString()))
								{
									this._requestInformation.OriginalLanguageId = GetQueryLanguage();
									cookObj.Values["SiteLanguage"] = this._requestInformation.OriginalLanguageId.ToString();
									this._requestInformation.ContentLanguage = this._requestInformation.OriginalLanguageId;
								}
							}
							else
							{
								cookObj.Values["SiteLanguage"] = this._requestInformation.DefaultContentLanguage.ToString();
								this._requestInformation.ContentLanguage = this._requestInformation.DefaultContentLanguage;
								this._requestInformation.OriginalLanguageId = this._requestInformation.DefaultContentLanguage;
							}

							if (EkFunctions.IsContextValid())
							{
								// The old response cookie of the same name is removed first, then
								// the new one is added, encoded when cookie encoding is on.
								HttpContext.Current.Response.Cookies.Remove(CookieName);
                                if (_isCookieEncryptionAllowed)
                                {
                                    HttpContext.Current.Response.Cookies.Add(SecureCookie.Encode(cookObj));
                                }
                                else
                                {
                                    HttpContext.Current.Response.Cookies.Add(cookObj);
                                }
								
							}
						}
					}

					// Under compliance over a secure request, culture and preview come from the
					// plain ecm cookie; otherwise they come from cookObj. Anonymous visitors take
					// the content language (the default if -1). Signed-in users with UserCulture 0
					// or missing take the default language, and others the parsed UserCulture,
					// where int.Parse throws on non-numeric text.
					if (_complianceMode && secureRequest)
					{
						HttpCookie plainCookObj = GetEcmCookie(false);

						if (Convert.ToInt64(GetCookieValue(plainCookObj, "user_id")) == 0 )
						{
							this._requestInformation.UserCulture = this._requestInformation.ContentLanguage;
							if (this._requestInformation.UserCulture == -1)
							{
								this._requestInformation.UserCulture = this._requestInformation.DefaultContentLanguage;
							}
						}
						else if (Convert.ToInt32(GetCookieValue(plainCookObj, "UserCulture")) == 0)
						{
							this._requestInformation.UserCulture = this._requestInformation.DefaultContentLanguage;
						}
						else
						{
							this._requestInformation.UserCulture = int.Parse(GetCookieValue(plainCookObj, "UserCulture"));
						}

						// Preview is on only for the exact value "1"; any other value, or none,
						// turns it off, though InitEcm may switch it on afterwards.
						if (GetCookieValue(plainCookObj, "site_preview") == "1")
						{
							this._requestInformation.PreviewMode = true;
						}
						else
						{
							this._requestInformation.PreviewMode = false;
						}
					}
					else
					{
						if (Convert.ToInt64(GetCookieValue(cookObj, "user_id")) == 0 )
						{
							this._requestInformation.UserCulture = this._requestInformation.ContentLanguage;
							if (this._requestInformation.UserCulture == -1)
							{
								this._requestInformation.UserCulture = this._requestInformation.DefaultContentLanguage;
							}
						}
						else if (Convert.ToInt32(GetCookieValue(cookObj, "UserCulture")) == 0)
						{
							this._requestInformation.UserCulture = this._requestInformation.DefaultContentLanguage;
						}
						else
						{
							this._requestInformation.UserCulture = int.Parse(GetCookieValue(cookObj, "UserCulture"));
						}

						if (GetCookieValue(cookObj, "site_preview") == "1")
						{
							this._requestInformation.PreviewMode = true;
						}
						else
						{
							this._requestInformation.PreviewMode = false;
						}
					}
					// Reads or creates the TellaraGUID cookie; the result is empty when there is
					// no valid context or an error occurs.
					this._requestInformation.ClientTellaraGUID = GetTellaraGUID();

					//Fix for 019069: Site came up in work area in a couple of logout cases because page refreshed despite TellaraToolbar cookie being null
					if (HttpContext.Current.Request.Cookies["TellaraToolbar"] != null)
					{
						// Without a TellaraToolbar cookie ShowBorders keeps its current value; "0"
						// hides borders and any other value shows them.
						if (HttpContext.Current.Request.Cookies["TellaraToolbar"].Value == "0")
						{
							this._requestInformation.ShowBorders = false;
						}
						else
						{
							this._requestInformation.ShowBorders = true;
						}
					}
					// Runs the preview check once per instance; it only switches PreviewMode on,
					// never off.
					this.InitEcm();
				}
                // An anonymous caller clears the cached admin flags held in an in-process session.
                if (this._requestInformation != null && this._requestInformation.CallerId == 0)
            	{
					this.ClearIsAdmin();
				}
				if (HttpContext.Current != null && HttpContext.Current.Session != null)
				{
					// Saved for the next request's forced-logout test and for the fingerprint
					// built in GetRequestInformation.
					HttpContext.Current.Session["ASPNetControlLogin"] = IsASPNetControlLogin;
				}

                // Runs even without an HttpContext, so service calls can replace the user,
                // language and preview state from their message header.
                ProcessServiceCall(this._requestInformation);
			}
			catch (Exception ex)
			{
				// Logged and rethrown, so a failure leaves GetRequestInformation without a result
				// and nothing is cached in Items.
				Jallavik.Cms.Instrumentation.Log.WriteError(ex);
				throw;
			}
		}
        /// <summary>
        /// Loads the device infomation.
        /// </summary>
        void LoadDeviceInfomation()
        {
            // A tellaraMobilePreview cookie with a non-empty dvcUserAgent replaces the request's
            // user agent after URL-decoding. The value "JallavikDevice" marks the device emulator,
            // whose properties then come from the preview cookie instead of detection.
            bool isEnforceUserAgent = false;
            bool isDeviceEmulator = false;
            HttpCookie devicePreviewCook = HttpContext.Current.Request.Cookies["tellaraMobilePreview"];
            string userAgent = HttpContext.Current.Request.UserAgent;

            if (devicePreviewCook != null && devicePreviewCook["dvcUserAgent"] != null)
            {
                string enforceUserAgent = GetCookieValue(devicePreviewCook, "dvcUserAgent");

                if (!string.IsNullOrEmpty(enforceUserAgent))
                {
                    userAgent = EkFunctions.UrlDecode(enforceUserAgent);
                    isEnforceUserAgent = true;
                    isDeviceEmulator = userAgent.Equals("JallavikDevice");
                }
            }

            EkDeviceInfo deviceInfo = null;
            deviceInfo = wurflProvider.GetDeviceInfo(userAgent);

            //Override according to device preview if is device emulator
            if (isDeviceEmulator && devicePreviewCook != null)
            {
                deviceInfo.DeviceModel = "JallavikDevice";
                deviceInfo.DeviceBrandName = "Jallavik";
                deviceInfo.DeviceType = devicePreviewCook["dvcType"];
                deviceInfo.DeviceResWidth = devicePreviewCook["dvcResWidth"];
                deviceInfo.DeviceResHeight = devicePreviewCook["dvcResHeight"];
                deviceInfo.DeviceImageWidth = devicePreviewCook["dvcImgWidth"];
                deviceInfo.DeviceImageHeight = devicePreviewCook["dvcImgHeight"];
                bool devicePreviewDualOrientation = false;
                // A missing or non-boolean dvcDualOrientation counts as supporting both
                // orientations.
                deviceInfo.SupportOrientation = bool.TryParse(devicePreviewCook["dvcDualOrientation"], out devicePreviewDualOrientation) ? devicePreviewDualOrientation : true;
            }

            // Each property below follows one rule. With an enforced user agent, no preview
            // cookie, or no subkey for it, the detected value is used and written to the ecm
            // cookie; otherwise the preview cookie's value wins. Example: a preview cookie with
            // dvcOs but no dvcMdl gives a detected model and the cookie's OS.
            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcMdl"] == null)
            {
                string devMdl = deviceInfo.DeviceModel;
                SetCookieValue("dvcMdl", devMdl);
                this._requestInformation.DeviceModel = devMdl;
            }
            else
            {
                this._requestInformation.DeviceModel = GetCookieValue(devicePreviewCook, "dvcMdl");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcOs"] == null)
            {
                string devOS = deviceInfo.DeviceOs;
                SetCookieValue("dvcOs", devOS);
                this._requestInformation.DeviceOs = devOS;
            }
            else
            {
                this._requestInformation.DeviceOs = GetCookieValue(devicePreviewCook, "dvcOs");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcType"] == null)
            {
                string devType = deviceInfo.DeviceType;
                SetCookieValue("dvcType", devType);
                this._requestInformation.DeviceType = devType;
            }
            else
            {
                this._requestInformation.DeviceType = GetCookieValue(devicePreviewCook, "dvcType");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcResWidth"] == null)
            {
                string devResWidth = deviceInfo.DeviceResWidth;
                SetCookieValue("dvcResWidth", devResWidth);
                this._requestInformation.DeviceResWidth = devResWidth;
            }
            else
            {
                this._requestInformation.DeviceResWidth = GetCookieValue(devicePreviewCook, "dvcResWidth");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcResHeight"] == null)
            {
                string devResHeight = deviceInfo.DeviceResHeight;
                SetCookieValue("dvcResHeight", devResHeight);
                this._requestInformation.DeviceResHeight = devResHeight;
            }
            else
            {
                this._requestInformation.DeviceResHeight = GetCookieValue(devicePreviewCook, "dvcResHeight");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcImgWidth"] == null)
            {
                string devImgWidth = deviceInfo.DeviceImageWidth;
                SetCookieValue("dvcImgWidth", devImgWidth);
                this._requestInformation.DeviceMaxImageWidth = devImgWidth;
            }
            else
            {
                this._requestInformation.DeviceMaxImageWidth = GetCookieValue(devicePreviewCook, "dvcImgWidth");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcImgHeight"] == null)
            {
                string devImgHeight = deviceInfo.DeviceImageHeight;
                SetCookieValue("dvcImgHeight", devImgHeight);
                this._requestInformation.DeviceMaxImageHeight = devImgHeight;
            }
            else
            {
                this._requestInformation.DeviceMaxImageHeight = GetCookieValue(devicePreviewCook, "dvcImgHeight");
            }

            if (isEnforceUserAgent || devicePreviewCook == null || devicePreviewCook["dvcDualOrientation"] == null)
            {
                string devDualOrientation = deviceInfo.SupportOrientation.ToString();
                SetCookieValue("dvcDualOrientation", devDualOrientation);
                this._requestInformation.DeviceSupportOrientation = deviceInfo.SupportOrientation;
            }
            else
            {
                // bool.Parse accepts only true or false text, ignoring case; other text throws,
                // and the catch in InitializeRequestInformation logs and rethrows.
                this._requestInformation.DeviceSupportOrientation = bool.Parse(GetCookieValue(devicePreviewCook, "dvcDualOrientation"));
            }            
        }        
        /********************
        

                      Private Methods for RequestInformationManager

        *********************/
        private EkRequestInformation InitializeConstantRequestInformation()
        {
            // The constant part of the request information is built once and kept in the
            // application cache under a fixed key, and each caller gets a clone. Without an
            // HttpContext nothing is cached, so every call rebuilds from configuration.
            EkRequestInformation requestInfo = null;
            if (HttpContext.Current != null)
            {
                requestInfo = HttpContext.Current.Cache.Get("urn:Jallavik:ConstantRequestInformationData") as EkRequestInformation;
            }
            
            if (requestInfo != null)
            {
                return requestInfo.Clone() as EkRequestInformation;
            }
            
            requestInfo = new EkRequestInformation();
            if (ConfigurationManager.ConnectionStrings != null && ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"] !=null)
            {
                requestInfo.SetConnectionStringSettings(ConfigurationManager.ConnectionStrings["Jallavik.DbConnection"]);
            }
            // Each setting uses the typed GetConfig helpers, so a missing or unparseable value
            // falls back to the default given on that line.
            requestInfo.IsCloud = GetConfigBoolean("IsCloud", false);
            requestInfo.HttpOnly = GetConfigBoolean("ek_HttpOnly", false);
            
            requestInfo.SMTPServerName = GetConfigString("ek_SMTPServer", "localhost");
            requestInfo.SMTPPort = GetConfigInteger("ek_SMTPPort", 25);
            requestInfo.SMTPUsername = GetConfigString("ek_SMTPUser", "");
            requestInfo.SMTPPassword = GetConfigString("ek_SMTPPass", "");
            requestInfo.SMTPEnableSsl = GetConfigBoolean("ek_SMTP_EnableSsL", false);
            
            requestInfo.MailFormat = GetConfigString("ek_MailFormat", "HTML");
            requestInfo.TreeModel = GetConfigInteger("ek_TreeModel", 1);
            requestInfo.WorkAreaDateFormat = GetConfigString("ek_workareaDateFormat", "long");
            requestInfo.FullTextSearch = GetConfigBoolean("ek_sqlfullsearch", false);
            requestInfo.LDAPMembershipUser = GetConfigBoolean("ek_LDAPMembershipUser", false);
            requestInfo.LinkManagement = GetConfigBoolean("ek_LinkManagement", true);
            requestInfo.ToolBarFormatTag = GetConfigString("ek_ToolBarFormatTag", "table");
            requestInfo.PagingSize = GetConfigInteger("ek_PageSize", 50);
            // These casts to short are unchecked, so a configured value above 32767 wraps.
            // Example: 40000 becomes -25536.
            requestInfo.LoginAttempts = (short)GetConfigInteger("ek_loginAttempts", 5);
            requestInfo.PasswordExpireDays = (short)GetConfigInteger("ek_passwordExpiryDays", 0);
            requestInfo.UseLegacyPasswordHash = GetConfigBoolean("ek_UseLegacyPasswordHash", false);
            requestInfo.PasswordReuseCount = (short)GetConfigInteger("ek_passwordReuseCount", 0);
            requestInfo.PasswordReuseTimeSpanDays = (short)GetConfigInteger("ek_passwordReuseTimeSpanDays", 0);
            requestInfo.PasswordCaseSensitive = GetConfigBoolean("ek_passwordCaseSensitive", false);

            // SitePath must be set first: ApplicationPath, AssetPath, WidgetsPath and XmlPath are
            // built on it, and AppImgPath and the default RedirectToLoginURL are built on
            // ApplicationPath.
            requestInfo.SitePath = EkFunctions.QualifyURL(GetConfigString("ek_sitePath", "/"), "/");
            requestInfo.WorkAreaDir = EkFunctions.QualifyURL(GetConfigString("ek_appPath", "WorkArea/"), "/");
            requestInfo.ApplicationPath = EkFunctions.QualifyURL(requestInfo.SitePath, requestInfo.WorkAreaDir);
            requestInfo.AssetPath = EkFunctions.QualifyURL(requestInfo.SitePath, GetConfigString("ek_assetPath", "/assets/"));
            requestInfo.WidgetsPath = EkFunctions.QualifyURL(requestInfo.SitePath, (EkFunctions.QualifyURL(GetConfigString("ek_widgetPath", "/widgets/"), "/")));
            requestInfo.AppImgPath = EkFunctions.QualifyURL(requestInfo.ApplicationPath, GetConfigString("ek_appImagePath", "images/application/"));
            // Any non-zero integer turns the flag on; text that is not an integer leaves it off.
            requestInfo.Debug_ShowHelpAlias = Convert.ToBoolean((GetConfigInteger("ek_Debug_ShowHelpAlias", 0) != 0));
            requestInfo.AppXSLTPath = GetConfigString("ek_appXSLTPath", "calendarAdmin/xslt");
            requestInfo.ForceApplyDefaultTaxonomy = this.GetConfigBoolean("ek_forceApplyDefaultTaxonomy", false);
			requestInfo.EnableReplication = false;
            // Stored as the text "on" or "off"; compliance mode below forces "on".
            requestInfo.HttpsProtocol = GetConfigBoolean("ek_UseSSL", false) ? "on" : "off";
            requestInfo.HostSSLPort = GetConfigString("ek_SSL_Port", "443");

            requestInfo.ActiveDirectorySettings.Enabled = GetConfigBoolean("ek_ADEnabled", true);
            requestInfo.ActiveDirectorySettings.AdvancedConfig = GetConfigBoolean("ek_ADAdvancedConfig", false);
            requestInfo.ActiveDirectorySettings.Username = GetConfigString("ek_ADusername", "");
            requestInfo.ActiveDirectorySettings.Password = EkFunctions.EncodeString(false, GetConfigString("ek_ADpassword", ""));
            requestInfo.ActiveDirectorySettings.AuthenticationProtocol = GetConfigString("ek_AUTH_Protocol", "None");

            requestInfo.RedirectorOn = GetConfigBoolean("ek_RedirectorInstalled", false);
            requestInfo.RedirectorManExt = GetConfigString("ek_RedirectorManualExt", ".aspx");
            requestInfo.Version = GetConfigString("ek_cmsversion", "?");
            requestInfo.BuildNumber = GetConfigString("ek_buildNumber", "?");
            requestInfo.ServicePack = GetConfigString("ek_ServicePack", "");
            requestInfo.XmlPath = EkFunctions.QualifyURL(requestInfo.SitePath, GetConfigString("ek_xmlPath", "XmlFiles"));
            requestInfo.AppName = GetConfigString("ek_appName", "CMS");
            requestInfo.IsDeviceDetectionEnabled = GetConfigBoolean("ek_EnableDeviceDetection", false);
            requestInfo.UserMenuType = GetConfigInteger("ek_UserMenuType", 0);
            requestInfo.EnableMultilingual = GetConfigInteger("ek_EnableMultilingual", 1);
            requestInfo.DefaultContentLanguage = GetConfigInteger("ek_DefaultContentLanguage", 1033);
            // ContentLanguage and OriginalLanguageId start equal to the default language, so an
            // object used without the cookie step still has a language.
            requestInfo.ContentLanguage = requestInfo.DefaultContentLanguage;
            requestInfo.OriginalLanguageId = requestInfo.DefaultContentLanguage;
            requestInfo.MenuDisplay = GetConfigInteger("ek_MenuDisplayType", 1);
            requestInfo.XliffVersion = GetConfigString("ek_XliffVersion", "1.1");            

            requestInfo.SetMultimediaSettings((NameValueCollection)ConfigurationManager.GetSection("mediaSettings"));
            requestInfo.LogLevel = (EkEnumeration.LogLevel)GetConfigInteger("ek_LogLevel", 0);
            requestInfo.FilterByLanguage = 0;
            requestInfo.AllocationBlockSize = GetConfigInteger("ek_IDAllocSize", 10000);
            requestInfo.IDAllocationURL = GetConfigString("ek_IDAllocWS", "");
            requestInfo.InvitationFromEmail = GetConfigString("ek_InvitationFromEmail", "");
            requestInfo.ExtensionServiceEnabled = GetConfigBoolean("ek_extensionServiceEnabled", true);
            requestInfo.EnableMessageBoardEmail = GetConfigBoolean("ek_EnableMessageBoardEmail", false);
            requestInfo.SyncCommunicationKey = GetConfigString("encodedValue", "");
            NameValueCollection syncSettings = ConfigurationManager.GetSection("eSyncSettings") as NameValueCollection;
            // Convert.ToBoolean accepts only true or false text here; other text throws
            // FormatException before anything is inserted into the cache.
            if (syncSettings != null && syncSettings.Get(eSyncEnabledKey) != null && syncSettings.Get(eSyncEnabledKey).Length > 0)
            {
                requestInfo.IsSyncEnabled = Convert.ToBoolean(syncSettings.Get(eSyncEnabledKey));
            }

			requestInfo.HighLightTerm = this.GetConfigBoolean(HighlightTextKey, true);
			requestInfo.EnableRequestCache = this.GetConfigBoolean(EnableRequestCacheConfigKey, true);
            requestInfo.EnableBusinessAnalyticsEventStorage = this.GetConfigBoolean(EnableBusinessAnalyticsEventStorage, true);
            requestInfo.EnableBusinessAnalyticsEventReports = this.GetConfigBoolean(EnableBusinessAnalyticsEventReports, true);

            NameValueCollection analyticsSettings = (NameValueCollection)ConfigurationManager.GetSection(AnalyticsSectionName);
            if (analyticsSettings != null && analyticsSettings.Count > 0)
            {
                // The configured text is reshaped to a capital first letter and lower-case rest
                // before Enum.Parse. Example: "NONE" becomes "None". An empty value makes
                // Substring throw, and an unknown name makes Enum.Parse throw.
                string suppressBeacon = EkEnumeration.SuppressProviderBeacon.None.ToString();
                if (analyticsSettings["suppressBeacon"] != null)
                {
                    suppressBeacon = analyticsSettings["suppressBeacon"].ToString();
                    suppressBeacon = suppressBeacon.Substring(0, 1).ToUpper() + suppressBeacon.Substring(1).ToLower();
                }
                requestInfo.AnalyticsSettings.SuppressBeacon = (EkEnumeration.SuppressProviderBeacon)Enum.Parse(typeof(EkEnumeration.SuppressProviderBeacon), suppressBeacon);
            }

            requestInfo.RedirectFromLoginKeyName = GetConfigString("ek_RedirectFromLoginKeyName", "");
            requestInfo.RedirectToLoginURL = GetConfigString("ek_RedirectToLoginURL", string.Format("{0}login.aspx?fromLnkPg=1", requestInfo.ApplicationPath));
            requestInfo.DisableWebAlerts = GetConfigBoolean("ek_DisableWebAlerts", false);            
                                    
            //commerce settings
            NameValueCollection nvc_commerce_settings = new NameValueCollection();            
            nvc_commerce_settings = (NameValueCollection)ConfigurationManager.GetSection(CommerceSectionName);
            // When the commerce section has no entries, only the measurement system is set, and
            // the static compliance flag keeps its earlier value.
            if (nvc_commerce_settings != null && nvc_commerce_settings.Count > 0)
            {
                if (nvc_commerce_settings["ek_ecom_TestMode"] != null)
                {
                    requestInfo.CommerceSettings.TestMode = Convert.ToBoolean(EkFunctions.ReadDbString(nvc_commerce_settings["ek_ecom_TestMode"]));
                }

                if (nvc_commerce_settings["adminEmail"] != null)
                {
                    requestInfo.CommerceSettings.AdminEmail = nvc_commerce_settings["adminEmail"].ToString();
                }

                // A missing key converts to 0. For 0 and for 840 no currency lookup runs, so the
                // commerce currency fields keep whatever the new object holds; other ids are
                // loaded through GetCurrencyById.
                requestInfo.DefaultCurrency = Convert.ToInt32(nvc_commerce_settings["ek_ecom_DefaultCurrencyId"]);
                if (requestInfo.DefaultCurrency > 0 && requestInfo.DefaultCurrency != 840)
                {
                    CurrencyData theCurrency = GetCurrencyById(requestInfo.DefaultCurrency, requestInfo);
                    requestInfo.CommerceSettings.CurrencyAlphaISO = theCurrency.AlphaIsoCode;
                    requestInfo.CommerceSettings.CurrencyId = theCurrency.Id;
                    requestInfo.CommerceSettings.CurrencyCultureCode = theCurrency.CultureCode;
                }

                // Only "English" and "Metric" are recognised, case-sensitively; anything else,
                // including a missing key, gives English.
                switch (nvc_commerce_settings["ek_MeasurementSystem"])
                {
                    case "English":
                        requestInfo.MeasurementSystem = EkEnumeration.MeasurementSystem.English;
                        break;
                    case "Metric":
                        requestInfo.MeasurementSystem = EkEnumeration.MeasurementSystem.Metric;
                        break;
                    default:
                        requestInfo.MeasurementSystem = EkEnumeration.MeasurementSystem.English;
                        break;
                }

                // Also updates the static flag read by the cookie helpers; Convert.ToBoolean of a
                // missing key gives false.
                _complianceMode = Convert.ToBoolean(nvc_commerce_settings["ek_ecom_ComplianceMode"]);
                requestInfo.CommerceSettings.ComplianceMode = _complianceMode;                

                requestInfo.CommerceSettings.OrderProcessingDisabled = Convert.ToBoolean(nvc_commerce_settings["ek_ecom_OrderProcessingDisabled"]);
                requestInfo.CommerceSettings.SendOrderReceivedEmailToAdmin = Convert.ToBoolean(nvc_commerce_settings["ek_ecom_SendOrderReceivedEmailToAdmin"]);
                requestInfo.CommerceSettings.ApplyTaxestoShipping = Convert.ToBoolean(nvc_commerce_settings["ek_ecom_ApplyTaxestoShipping"]);
                requestInfo.CommerceSettings.CalculationCache = Convert.ToDouble(nvc_commerce_settings["ek_ecom_CalculationCache"]);
                requestInfo.CommerceSettings.ApplyDefaultRegion = Convert.ToBoolean(nvc_commerce_settings["ek_ecom_ApplyDefaultRegion"]);
                // Compliance mode forces https and a password history of at least 4. Example: "6"
                // stays 6, while "2", an empty value or non-numeric text all become 4.
                if (requestInfo.CommerceSettings.ComplianceMode)
                {
                    requestInfo.HttpsProtocol = "on";
                    int passwordHistoryValue = 0;
                    if(!int.TryParse(nvc_commerce_settings["ek_ecom_PasswordHistory"], out passwordHistoryValue) || passwordHistoryValue < 4)
                    {
                        passwordHistoryValue = 4;
                    }
                    requestInfo.CommerceSettings.PasswordHistory = passwordHistoryValue;
                }
            }
            else
            {
                requestInfo.MeasurementSystem = EkEnumeration.MeasurementSystem.English;
            }
            
            if (HttpContext.Current != null)
            {
                // Inserted without an expiration, so the entry stays until the cache drops it or
                // the application restarts.
                HttpContext.Current.Cache.Insert("urn:Jallavik:ConstantRequestInformationData", requestInfo);
            }

            // A clone is returned so the cached instance is not handed to callers.
            return requestInfo.Clone() as EkRequestInformation;
        }

        /// <summary>
        /// Empty keys return the default at once. Otherwise the raw appSettings value is looked up
        /// once and kept in AppSettings, including a null for a missing key, and a null or empty
        /// value returns the default. Example: a missing ek_PageSize caches null and each call
        /// returns the caller's default.
        /// </summary>
        private static string GetConfigString(string key, string defaultValue)
        {
            string configValue = "";

            if (!string.IsNullOrEmpty(key))
            {
                if (!AppSettings.TryGetValue(key, out configValue))
                {
                    configValue = ConfigurationManager.AppSettings[key];
                    AppSettings.TryAdd(key, configValue);
                }

                if (string.IsNullOrEmpty(configValue))
                    return defaultValue;
                else
                    return configValue;
            }
            else
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// bool.TryParse accepts true or false in any letter case, ignoring surrounding spaces;
        /// values such as "1" or "yes" fall back to the default. Example: "True" gives true, "1"
        /// gives defaultValue.
        /// </summary>
        private bool GetConfigBoolean(string key, bool defaultValue)
        {
            bool retValue = defaultValue;
            string configValue = GetConfigString(key, "");

            if (!string.IsNullOrEmpty(configValue))
            {
                if (!bool.TryParse(configValue, out retValue))
                {
                    return defaultValue;
                }
                else
                {
                    return retValue;
                }
            }
            else
            {
                return defaultValue;
            }
        }

		/// <summary>
		/// Text that int.TryParse rejects, including values beyond the int range, returns the
		/// default. Example: "50x" or "3000000000" gives defaultValue.
		/// </summary>
		private static int GetConfigInteger(string key, int defaultValue)
		{
			int retValue = defaultValue;
			string configValue = GetConfigString(key, "");

			if (!string.IsNullOrEmpty(configValue))
			{
				if (!int.TryParse(configValue, out retValue))
				{
					return defaultValue;
				}
				else
				{
					return retValue;
				}
			}
			else
			{
				return defaultValue;
			}
		}

        /// <summary>
        /// Same rule as GetConfigInteger, using the long range.
        /// </summary>
        private static long GetConfigLong(string key, long defaultValue)
        {
            long retValue = defaultValue;
            string configValue = GetConfigString(key, "");

            if (!string.IsNullOrEmpty(configValue))
            {
                if (!long.TryParse(configValue, out retValue))
                {
                    return defaultValue;
                }
                else
                {
                    return retValue;
                }
            }
            else
            {
                return defaultValue;
            }
        }

        /// <summary>
        /// Shortcut that uses 0 as the default.
        /// </summary>
        private static long GetConfigLong(string key)
        {
            return GetConfigLong(key, 0);
        }

        /// <summary>
        /// Accepts a bool as it is, the text "0" or "1", or text bool.TryParse understands; any
        /// other text gives false. A null value throws when ToString is called. Example: "True"
        /// gives true, "yes" gives false.
        /// </summary>
        private bool GetBoolValue(Object value)
        {
            bool retBool = false;
            if (value is bool)
            {
                retBool = (bool)value;
            }
            else if (value.ToString() == "0")
            {
                retBool = false;
            }
            else if (value.ToString() == "1")
            {
                retBool = true;
            }
            else
            {
                bool.TryParse(value.ToString(), out retBool);
            }
            return retBool;
        }
		
		/// <summary>
		/// If compliance is needed, get the secure cookie
		/// </summary>
		/// <returns>HttpCookie</returns>
		public static HttpCookie GetEcmCookie()
		{
			// Picks the secure cookie only when compliance mode is on and the request is over
			// https or the session marks a compliance user.
			return GetEcmCookie(IsSecureCookieRequired());
		}

        private static bool IsSecureCookieRequired()
        {
            return _complianceMode && IsSecureRequestOrComplianceUser();
        }

        /// <summary>
        /// Whether the current request is over https or its session marks a compliance user.
        /// </summary>
        private static bool IsSecureRequestOrComplianceUser()
        {
            // The session flag is set by SetAuthenticationCookie for commerce administrators in
            // compliance mode; either that flag or an https URL is enough.
            bool usingSSL = false;
            bool complianceRequired = false;
            if (HttpContext.Current != null)
            {
                if (HttpContext.Current.Request != null)
                {
                    usingSSL = (HttpContext.Current.Request.Url.Scheme == "https");
                }
                if (HttpContext.Current.Session != null && HttpContext.Current.Session["ecmComplianceRequired"] != null)
                {
                    complianceRequired = EkFunctions.GetBoolFromYesNo(HttpContext.Current.Session["ecmComplianceRequired"].ToString());
                }
            }
            return complianceRequired || usingSSL;
        }

        public static HttpCookie GetEcmCookie(bool secure)
        {
			// Looks for the ecm cookie, or for ecmSecure when a secure cookie is asked for and the
			// plain ecm cookie shows a positive user_id (decoded first when encoding is on). A
			// cookie is returned only when its dm subkey fits the current host. Any exception,
			// such as a non-numeric user_id in long.Parse, gives null.
			string name = CookieName;
			HttpCookie cookie = null;

            try
            {
                if (secure && HttpContext.Current != null && HttpContext.Current.Request != null && HttpContext.Current.Request.Cookies[name] != null)
                {
                    if (_isCookieEncryptionAllowed)
                    {
                        HttpCookie tempCookie = SecureCookie.Decode(HttpContext.Current.Request.Cookies[name]);

                        if (tempCookie["user_id"] != null && EkFunctions.ReadDbLongNumber(tempCookie["user_id"], 0L) > 0)
                        {
                            name = SecureCookieName;
                        }
                    }
                    else
                    {
                        if (HttpContext.Current.Request.Cookies[name]["user_id"] != null && long.Parse(HttpContext.Current.Request.Cookies[name]["user_id"]) > 0)
                        {
                            name = SecureCookieName;
                        }
                    }
                }

                if (EkFunctions.IsContextValid())
                {
                    // Scans from the last request cookie backwards, comparing names without case,
                    // so with duplicate names the later cookie is tried first. A cookie whose dm
                    // does not fit moves the scan on to earlier ones.
                    for (int i = HttpContext.Current.Request.Cookies.Count - 1; i >= 0; i += -1)
                    {
                        if (HttpContext.Current.Request.Cookies[i].Name.ToLower() == name.ToLower())
                        {
                            cookie = HttpContext.Current.Request.Cookies[i];
                            // These flags are set on the request's cookie object, so they travel
                            // with it when SetECMCookieValue adds that object to the response.
                            cookie.Secure = secure;
                            SetSameSiteAttribute(cookie, "Lax");

                            if (ConfigurationManager.AppSettings["ek_HttpOnly"] == "true")
                            {
                                cookie.HttpOnly = true;
                            }

                            if (cookie != null)
                            {
                                // With encoding on, a cookie lacking a plain user_id is decoded.
                                // One that shows any identity or language subkey in plain form is
                                // rejected, and the scan stops with null.
                                if (_isCookieEncryptionAllowed && cookie["user_id"] == null)
                                {
                                    cookie = SecureCookie.Decode(cookie);

                                }
                                else if (_isCookieEncryptionAllowed && (cookie["user_id"] != null || cookie["DefaultLanguage"] != null || cookie["AuthenticationToken"] != null || cookie["unique_id"] != null))
                                {
                                    cookie = null;
                                    break;
                                }

                                // Accepted when the host contains dm without its leading dot,
                                // equals dm, or, with multiple domains, dm is the parent domain.
                                // Example: host "a.b.c" accepts dm ".b.c" and rejects ".x.y"; a
                                // cookie without dm is rejected.
                                if ((cookie["dm"] != null && HttpContext.Current.Request.Url.Host.ToLower().Contains(cookie["dm"].ToLower().TrimStart('.')))
                                    || (cookie["dm"] != null && cookie["dm"].ToLower() == HttpContext.Current.Request.Url.Host)
                                    || (_isMultidomainAllowed && cookie["dm"] != null && HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length > 2
                                        && cookie["dm"].ToLower() == HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf(".")))
                                    || (_isMultidomainAllowed && cookie["dm"] != null && HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length == 2
                                        && cookie["dm"].ToLower() == "." + HttpContext.Current.Request.Url.Host)
                                    )
                                {
                                    break;
                                }
                                else
                                {
                                    cookie = null;
                                }
                            }
                        }
                    }
                }
            }
            catch { }
			

			return cookie;
        }

        /// <summary>
        /// Created only when the request has no EkAnalytics cookie; it lasts one year on path "/"
        /// and is HttpOnly when ek_HttpOnly is exactly "true".
        /// </summary>
        public static void CreateAnalyticCookie(string cookieValue)
        {
            HttpCookie analyticsCookie = null;
            if (EkFunctions.IsContextValid())
            {
                if (HttpContext.Current.Request.Cookies.Get("EkAnalytics") == null)
                {
                    analyticsCookie = new System.Web.HttpCookie("EkAnalytics", cookieValue);
                    analyticsCookie.Path = "/";
                    analyticsCookie.Expires = System.DateTime.UtcNow.AddYears(1);
                    if (ConfigurationManager.AppSettings["ek_HttpOnly"] == "true")
                    {
                        analyticsCookie.HttpOnly = true;
                    }
                    HttpContext.Current.Response.Cookies.Add(analyticsCookie);
                }
            }
        }

        /// <summary>
        /// Gets value for the given key in the cookie
        /// </summary>
        /// <param name="cookie"></param>
        /// <param name="keyName"></param>
        /// <returns></returns>
        public string GetCookieValue(HttpCookie cookie, string keyName)
        {
			// A missing subkey gives null. With a null cookie the current ecm cookie is used
			// instead, and if that is also null the indexer throws NullReferenceException.
			if (cookie != null)
			{
				return cookie[keyName];
			}
			else
			{
				cookie = GetEcmCookie();
				return cookie[keyName];
			}
        }

        /// <summary>
        /// This retrieves cookie values from the ECM Cookie.
        /// </summary>
        /// <param name="keyName"></param>
        /// <returns></returns>
        public string GetCookieValue(string keyName)
        {
            // Unlike the other overload, returns null when no ecm cookie is found.
            string cookieValue = null;
            HttpCookie cookie = null;
			cookie = GetEcmCookie();
			if (cookie != null)
			{
				cookieValue = cookie[keyName];
			}
            return cookieValue;
        }

        public static void SetECMCookieValue(string keyName, string cookieValue)
        {
            try
            {
                // Changes only an existing cookie found by GetEcmCookie, which may be ecm or
                // ecmSecure; with none, nothing is written. The updated cookie replaces any
                // response cookie of the same name, encoded when encoding is on, and any exception
                // is swallowed.
                HttpCookie cookie = GetEcmCookie();

                if (cookie != null)
                {
                    cookie.Values[keyName] = cookieValue;
                    // Domain follows the same order as the cookie creation paths: ek_UseDomain
                    // first, then the parent domain of a host with three or more labels, then the
                    // host with a leading dot for two labels.
                    if (_isMultidomainAllowed && !string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_UseDomain"]))
                    {
                        cookie.Domain = ConfigurationManager.AppSettings["ek_UseDomain"];
                    }
                    else if (_isMultidomainAllowed && HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length > 2)
                    {
                        cookie.Domain = HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf("."));
                    }
                    else if (_isMultidomainAllowed && HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length == 2)
                    {
                        cookie.Domain = "." + HttpContext.Current.Request.Url.Host;
                    }

                    HttpContext.Current.Response.Cookies.Remove(cookie.Name);
                    
                    if (_isCookieEncryptionAllowed)
                    {
                        HttpContext.Current.Response.Cookies.Add(SecureCookie.Encode(cookie));
                    }
                    else
                    {
                        HttpContext.Current.Response.Cookies.Add(cookie);
                    }   
                }
            }
            catch (Exception) { }
        }

        /// <summary>
        /// Sets value for the given key in the cookie
        /// </summary>
        /// <param name="keyName"></param>
        /// <param name="cookieValue"></param>
        public void SetCookieValue(string keyName, string cookieValue)
        {
            // Instance wrapper over the static setter, so the same rules for missing cookies and
            // swallowed errors apply.
            SetECMCookieValue(keyName, cookieValue);
        }

        /// <summary>
        /// Deletes the cookie
        /// </summary>
        public void DeleteCookie()
        {
            // Expires the plain ecm cookie one year back on path "/"; the ecmSecure cookie is not
            // touched here.
            if (EkFunctions.IsContextValid() && HttpContext.Current.Request.Cookies[CookieName] != null)
            {
				HttpContext.Current.Request.Cookies[CookieName].Path = "/";
				HttpContext.Current.Request.Cookies[CookieName].Expires = System.DateTime.UtcNow.AddYears(-1);
				
                HttpContext.Current.Response.SetCookie(HttpContext.Current.Request.Cookies[CookieName]);
            }
        }

        public void InitEcm()
        {
            // Preview mode is switched on, never off. With a non-blank cmsMode query it needs
            // "preview" in any case or a true site_preview, plus a user_id that is not "0".
            // Without the query, both subkeys must exist, site_preview must be true and user_id
            // must not be "0".
            if (!_initExecuted)
            {
                string qString = "";
                if (EkFunctions.IsContextValid())
                {
                    qString = HttpContext.Current.Request.QueryString["cmsMode"];
                }

                if (qString!=null && !string.IsNullOrEmpty(qString.Trim())) {
                	if (((qString.ToLower() == "preview") || this.GetBoolValue(ecmCookie("site_preview"))) && (ecmCookie("user_id") != "0")) {
                        this._requestInformation.PreviewMode = true;
                    }
                }
                else
                {
					if (ecmCookie("site_preview") != null && ecmCookie("user_id")!=null && (GetBoolValue(ecmCookie("site_preview")) && ecmCookie("user_id") != "0"))
					{
						this._requestInformation.PreviewMode = true;
					}
                }
                _initExecuted = true;
            }
        }

        /// <summary>
        /// Returns null when there is no ecm cookie or the subkey is missing.
        /// </summary>
        private string ecmCookie(string keyName)
        {
			HttpCookie cookie = GetEcmCookie();
			string retVal = null;
			if (cookie != null)
			{
				retVal = cookie[keyName];
			}
            return retVal;
        }

        /// <summary>
        /// Same rule as the start of InitializeRequestInformation: 840 unless the commerce section
        /// has entries, in which case a missing key gives 0.
        /// </summary>
        private int GetDefaultCurrency()
        {
            int default_currency_id=840;

            NameValueCollection commerce_settings = new NameValueCollection();
            commerce_settings = (NameValueCollection)ConfigurationManager.GetSection(CommerceSectionName);
            if (commerce_settings != null && commerce_settings.Count > 0)
            {
                default_currency_id = Convert.ToInt32(commerce_settings["ek_ecom_DefaultCurrencyId"]);
            }
            return default_currency_id;
        }

        private void AddCookieWithDefaults()
        {
            // Writes an anonymous cookie with zero ids, the default language for every language
            // subkey and UserCulture, and the default currency for both currency subkeys. It is
            // added to the response only when an HttpContext exists, without a SameSite setting,
            // and encoded when encoding is on.
            HttpCookie cookObj = new HttpCookie(CookieName);
            cookObj.Values["user_id"] = "0";
            cookObj.Values["isMembershipUser"] = "0";
            cookObj.Values["site_id"] = "";
            cookObj.Values["username"] = "";
            cookObj.Values["new_site"] = _requestInformation.SitePath;
            cookObj.Values["unique_id"] = System.Convert.ToString(0);
            cookObj.Values["site_preview"] = "0";
            cookObj.Values["langvalue"] = "0";

            cookObj.Values["DefaultLanguage"] = _requestInformation.DefaultContentLanguage.ToString();
            cookObj.Values["NavLanguage"] = _requestInformation.DefaultContentLanguage.ToString();
            cookObj.Values["LastValidLanguageID"] = _requestInformation.DefaultContentLanguage.ToString();

            cookObj.Values["DefaultCurrency"] = _requestInformation.DefaultCurrency.ToString();
            cookObj.Values["SiteCurrency"] = _requestInformation.DefaultCurrency.ToString();
            cookObj.Values[ContentTypeUrlParam] = "";

            cookObj.Values["UserCulture"] = _requestInformation.DefaultContentLanguage.ToString();

            cookObj.Values["SiteLanguage"] = _requestInformation.DefaultContentLanguage.ToString();

            if (HttpContext.Current != null)
            {
                if (_isMultidomainAllowed)
                {
                    if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_UseDomain"]))
                    {
                        cookObj.Values["dm"] = ConfigurationManager.AppSettings["ek_UseDomain"];
                        cookObj.Domain = ConfigurationManager.AppSettings["ek_UseDomain"];
                    }
                    else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length > 2)
                    {
                        cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf("."));
                        cookObj.Domain = HttpContext.Current.Request.Url.Host.Substring(HttpContext.Current.Request.Url.Host.IndexOf("."));
                    }
                    else if (HttpContext.Current.Request.Url.Host.Length > 0 && HttpContext.Current.Request.Url.Host.IndexOf(".") > -1 && HttpContext.Current.Request.Url.Host.Split('.').Length == 2)
                    {
                        cookObj.Values["dm"] = "." + HttpContext.Current.Request.Url.Host;
                        cookObj.Domain = "." + HttpContext.Current.Request.Url.Host;
                    }
                    else
                    {
                        cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host;
                    }
                }
                else
                {
                    cookObj.Values["dm"] = HttpContext.Current.Request.Url.Host;
                }

                if (_isCookieEncryptionAllowed)
                {
                    HttpContext.Current.Response.Cookies.Add(SecureCookie.Encode(cookObj));
                }
                else
                {
                    HttpContext.Current.Response.Cookies.Add(cookObj);
                }
            }
        }

        public static String GetTellaraGUID()
        {
            try
            {
                // Looks for a TellaraGUID cookie from the last request cookie backwards and
                // creates one lasting a year when there is none. An empty or non-GUID value is
                // replaced with a new GUID and the EkAnalytics cookie is created. A cookie created
                // here already holds a valid GUID, so that step runs only for a bad existing
                // value. Errors give an empty string.
                HttpCookie tellaraGuid = null;

                if (EkFunctions.IsContextValid())
                {
                    string newGuid = Guid.NewGuid().ToString();
                    Guid tellaraGuidValue;

                    for (int i = HttpContext.Current.Request.Cookies.Count - 1; i >= 0; i--)
                    {
                        if (HttpContext.Current.Request.Cookies[i].Name == "TellaraGUID")
                        {
                            tellaraGuid = HttpContext.Current.Request.Cookies[i];
                            break;
                        }
                    }

                    if (tellaraGuid == null)
                    {
                        tellaraGuid = new HttpCookie("TellaraGUID", newGuid);
                        tellaraGuid.Path = "/";
                        tellaraGuid.Expires = System.DateTime.UtcNow.AddYears(1);
                        if (ConfigurationManager.AppSettings["ek_HttpOnly"] == "true")
                        {
                            tellaraGuid.HttpOnly = true;
                        }
                        HttpContext.Current.Response.Cookies.Add(tellaraGuid);
                    }

                    if (string.IsNullOrEmpty(tellaraGuid.Value) || !Guid.TryParse(tellaraGuid.Value, out tellaraGuidValue))
                    {
                        tellaraGuid.Value = newGuid;
                        HttpContext.Current.Response.Cookies.Set(tellaraGuid);

                        // create the analytic cookie when a new TellaraGUID cookie is created.
                        CreateAnalyticCookie("0");
                    }

                    return tellaraGuid.Value;
                }
            }
            catch { }
            
            return string.Empty;
        }
        
        public int GetQueryLanguage()
		{
			// Defaults to the current working language. LangType is parsed after removing '#'
			// characters. Example: "12#" gives 12, while "abc" keeps the default. A missing
			// HttpContext makes the access throw, which is caught and also keeps the default.
			int id = this._contentLanguage; //by default, use the user's language
			int languageIDNum = 0;
			try
			{

				if (HttpContext.Current.Request.QueryString["LangType"] != null && HttpContext.Current.Request.QueryString["LangType"].Length > 0 && int.TryParse(HttpContext.Current.Request.QueryString["LangType"].Replace("#", ""), out languageIDNum))
				{
					id = languageIDNum;
				}
			}
			catch
			{                
			}
			return id;
		}
        /// <summary>
        /// Converts a relative path (ie. ~/blah/foobar.aspx) and converts it into an absolute path on disk.
        /// </summary>
        /// <param name="relativePath">Relative path.</param>
        /// <returns></returns>
        public static string MapPath(string relativePath)
        {
            // Uses the web request's server when present. In a service call without one, it uses
            // the hosting environment, and failing that the folder of this assembly. Example: an
            // assembly in "X:\site\bin" and "/data/a.xml" give "X:\site\bin\data\a.xml". With
            // neither context the result is an empty string.
            string returnPath = "";

            if (HttpContext.Current != null)
            {
                returnPath = HttpContext.Current.Server.MapPath(relativePath);
            }
            else if (OperationContext.Current != null)
            {
                returnPath = HostingEnvironment.MapPath(relativePath);
                if (string.IsNullOrEmpty(returnPath))
                {
                    // don't have the app context, calculate from the assembly location
                    returnPath = Assembly.GetExecutingAssembly().Location;
                    int lastSlashPosition = returnPath.LastIndexOf("\\");
                    if (lastSlashPosition > 0)
                    {
                        returnPath = returnPath.Substring(0, lastSlashPosition);
                    }
                    relativePath = relativePath.Replace("/", "\\").TrimStart('\\');

                    returnPath = Path.Combine(returnPath, relativePath);
                }
            }

            return returnPath;
        }

        /// <summary>
        /// Process the web service header and set the users
        /// </summary>
        public static void ProcessServiceCall(EkRequestInformation requestInformation)
        {
            // Requests acting as the internal admin are left as they are. Only a service call with
            // a To header is changed: host and port come from that address, and a token that
            // resolves to a user sets the ids, token and client GUID. A positive LanguageId sets
            // the content language, and preview is only switched on.
            if (requestInformation.UserId == EkConstants.InternalAdmin)
            {
                return;
            }
            if (OperationContext.Current != null && OperationContext.Current.IncomingMessageHeaders != null && OperationContext.Current.IncomingMessageHeaders.To != null)
            {
                requestInformation.HostUrl = OperationContext.Current.IncomingMessageHeaders.To.Host;
                requestInformation.HostPort = OperationContext.Current.IncomingMessageHeaders.To.Port.ToString();

                //First, we need to get take the authentication token, verify it against the user, and set the user.
                ServiceHeader serviceReqHeader = ServiceHeader.ReadCurrentHeader();
                if (serviceReqHeader != null)
                {
                    if (!string.IsNullOrEmpty(serviceReqHeader.AuthenticationToken))
                    {
                        UserData userInfo = GetUserByToken(serviceReqHeader.AuthenticationToken, requestInformation);

                        if (userInfo != null)
                        {
                            requestInformation.UserId = userInfo.Id;
                            requestInformation.CallerId = userInfo.Id;

                            requestInformation.AuthenticationToken = serviceReqHeader.AuthenticationToken;
                            requestInformation.ClientTellaraGUID = userInfo.SessionId.ToString();
                        }
                    }

                    //Sets the culture for the service request..
                    if (serviceReqHeader.LanguageId > 0)
                    {
                        requestInformation.ContentLanguage = serviceReqHeader.LanguageId;
                    }

                    if (serviceReqHeader.InPreviewMode)
                    {
                        requestInformation.PreviewMode = true;
                    }
                }
            }
        }

        /// <summary>
        /// Creates the ECM cookie
        /// </summary>
        /// <param name="userInfo"></param>
        /// <param name="requestInformation"></param>
        /// <param name="currencyId"></param>
        /// <param name="languageId"></param>
        public void SetAuthenticationCookie(UserData userInfo, EkRequestInformation requestInformation, long currencyId, int languageId)
        {
			// Order matters: the old ecm cookie is expired, a non-persistent forms-authentication
			// cookie is added, and the new ecm cookie then replaces any response cookie of that
			// name. The configuration flags are read afresh here into locals instead of the static
			// fields. Any exception is passed to EkException.ThrowException.
			bool validComplianceUser = false;
			string template = null;
			bool isCookieEncryptionAllowed = false;
			bool isMultidomainAllowed = false;

            HttpContext context = HttpContext.Current;
            try
            {
                if (! EkFunctions.IsContextValid())
                {
                    return;
                }
                DeleteCookie();
				HttpCookie formsCookie = FormsAuthentication.GetAuthCookie(userInfo.Username, false);
				UserContext.CurrentUsername = userInfo.Username;
				context.Response.Cookies.Add(formsCookie);

                HttpCookie cookObj = new HttpCookie(CookieName);
                SetSameSiteAttribute(cookObj, "Lax");
                // site_id joins the site path and sign-in number with a comma, which
                // InitializeRequestInformation parses into CookieSite; unique_id holds the same
                // sign-in number that IsSignInStored later compares.
                cookObj.Values["user_id"] = Convert.ToString(userInfo.Id);
                cookObj.Values["AuthenticationToken"] = userInfo.AuthenticationToken;
				cookObj.Values["site_id"] = requestInformation.SitePath + "," + System.Convert.ToString(userInfo.LoginIdentification);
				cookObj.Values["userfullname"] = EkFunctions.UrlEncode(userInfo.Username);
				cookObj.Values["displayname"] = EkFunctions.UrlEncode(userInfo.DisplayName);
				cookObj.Values["username"] = EkFunctions.UrlEncode(userInfo.Username);
				cookObj.Values["new_site"] = requestInformation.SitePath;
				cookObj.Values["unique_id"] = System.Convert.ToString(userInfo.LoginIdentification);
				cookObj.Values["editoroptions"] = userInfo.EditorOption;
				cookObj.Values["site_preview"] = "0";
				cookObj.Values["langvalue"] = "";
				cookObj.Values["isMembershipUser"] = (userInfo.IsMemberShip) ? "1" : "0";
				cookObj.Values["last_login_date"] = userInfo.LastLoginDate;

                isMultidomainAllowed = EkFunctions.GetConfigBoolean("ek_allowMultipleDomain", false);
                isCookieEncryptionAllowed = EkFunctions.GetConfigBoolean("ek_EnableCookieEncryption", false);

				// Same domain choice as the anonymous cookie, so GetEcmCookie's dm check accepts
				// this cookie on the same hosts.
				if (isMultidomainAllowed)
				{
					if (!string.IsNullOrEmpty(ConfigurationManager.AppSettings["ek_UseDomain"]))
					{
						cookObj.Values["dm"] = ConfigurationManager.AppSettings["ek_UseDomain"];
                        cookObj.Domain = ConfigurationManager.AppSettings["ek_UseDomain"];
					}
					else if (context.Request.Url.Host.Length > 0 && context.Request.Url.Host.IndexOf(".") > -1 && context.Request.Url.Host.Split('.').Length > 2)
					{
						cookObj.Values["dm"] = context.Request.Url.Host.Substring(context.Request.Url.Host.IndexOf("."));
                        cookObj.Domain = context.Request.Url.Host.Substring(context.Request.Url.Host.IndexOf("."));
					}
					else if (context.Request.Url.Host.Length > 0 && context.Request.Url.Host.IndexOf(".") > -1 && context.Request.Url.Host.Split('.').Length == 2)
					{
						cookObj.Values["dm"] = "." + context.Request.Url.Host;
                        cookObj.Domain = "." + context.Request.Url.Host;
					}
					else
					{
						cookObj.Values["dm"] = context.Request.Url.Host;
					}
				}
				else
				{
					cookObj.Values["dm"] = context.Request.Url.Host;
				}

				AppSettingsReader configurationAppSettings = new AppSettingsReader();

				int defaultLanguage = requestInformation.DefaultContentLanguage;
				cookObj.Values["DefaultLanguage"] = defaultLanguage.ToString();
				cookObj.Values["NavLanguage"] = defaultLanguage.ToString();
				// SiteLanguage and SiteCurrency take the values passed in, while the default
				// language and currency come from the request information.
				cookObj.Values["SiteLanguage"] = languageId.ToString();

                int defaultCurrency = requestInformation.CommerceSettings.DefaultCurrencyId;
				cookObj.Values["DefaultCurrency"] = defaultCurrency.ToString();
				cookObj.Values["SiteCurrency"] = currencyId.ToString();

				if (userInfo.UserPreference != null)
				{
					template = userInfo.UserPreference.Template;
					cookObj.Values["template"] = template;
					cookObj.Values["folderid"] = userInfo.UserPreference.FolderId;
					cookObj.Values["width"] = userInfo.UserPreference.Width.ToString();
					cookObj.Values["height"] = userInfo.UserPreference.Height.ToString();
					cookObj.Values["pagesize"] = userInfo.UserPreference.PageSize.ToString();
					cookObj.Values["FolderPath"] = userInfo.UserPreference.FolderPath;
					cookObj.Values["DisplayBorders"] = userInfo.UserPreference.DisplayBorders;
					cookObj.Values["DisplayTitleText"] = userInfo.UserPreference.DisplayTitleText;
				}

				cookObj.Values["UserCulture"] = userInfo.LanguageId.ToString();

				cookObj.Values["LastValidLanguageID"] = defaultLanguage.ToString();
				IUser userService = ObjectFactory.GetUser();

                // Only a commerce administrator in compliance mode is marked in the session; that
                // mark makes later requests look for the ecmSecure cookie even without https.
                validComplianceUser = (requestInformation.CommerceSettings.ComplianceMode && userService.IsUserCommerceAdmin(userInfo.Id));
				if (context.Session != null)
				{
					context.Session["ecmComplianceRequired"] = validComplianceUser;
					context.Session["ecmLastAccessed"] = System.DateTime.UtcNow;
				}
				context.Response.Cookies.Remove(CookieName);
                if (isCookieEncryptionAllowed)
                {
                    context.Response.Cookies.Add(SecureCookie.Encode(cookObj));
                }
                else
                {
                    context.Response.Cookies.Add(cookObj);
                }

				//in compliance mode, clone the ecm cookie to the ecmSecure cookie
				if (requestInformation.CommerceSettings.ComplianceMode)
				{
					//	PURPOSE:
					//	This purpose of this exercise is to create duplicate cookie that is
					//	[secure] for consumption in a [secure] HTTPS session.
					//
					//  FIRST:
					// Create a new cookie [with the compliance name] as a cloned copy of the standard
					// one just created above with the identical contents [including a duplicate expiration].
					//
					//	SECOND:
					//  For the cloned setting, set the secure value to true.
					//
					
					HttpCookie secureCookieObj = this.CloneCookie(SecureCookieName, cookObj);
					secureCookieObj.Secure = true;
					SetSameSiteAttribute(secureCookieObj, "Lax");
					// Any ecmSecure cookie already in the response is removed first, so only the
					// new copy is sent.
					context.Response.Cookies.Remove(SecureCookieName);

					if (isCookieEncryptionAllowed) 
					{
						context.Response.Cookies.Add(SecureCookie.Encode(secureCookieObj));
					}
					else
					{
						context.Response.Cookies.Add(secureCookieObj);
					}
				}
				// IsDirty stops InitializeRequestInformation from reusing this object if it is
				// read back from the session. The identity fields are updated so the current
				// request sees the new user at once.
				requestInformation.IsDirty = true;
				requestInformation.CallerId = userInfo.Id;
				requestInformation.LoggedInUsername = userInfo.Username;
				requestInformation.UserId = userInfo.Id;
				requestInformation.IsMembershipUser = (userInfo.IsMemberShip) ? 1 : 0;
				if (HttpContext.Current != null && HttpContext.Current.Session != null)
				{
					// These session ids take precedence over cookie values on later requests and
					// feed the fingerprint in GetRequestInformation.
					context.Session["ekuserid"] = userInfo.Id;
					context.Session["ekuniqueid"] = userInfo.LoginIdentification;
					context.Session["ekismembershipuser"] = userInfo.IsMemberShip;
				}
			}
			catch (Exception ex)
			{
				EkException.ThrowException(ex);
			}
		}

        /// <summary>
        /// Clone Cookie with new name.
        /// </summary>
        /// <param name="name"></param>
        /// <param name="cook"></param>
        /// <returns></returns>
        private HttpCookie CloneCookie(string name, HttpCookie cook)
        {
            // Copies domain, expiry, flags and path, then copies each subkey by position; a key
            // with several values reaches the copy as one comma-joined value.
            HttpCookie retCook = new HttpCookie(name);
            retCook.Domain = cook.Domain;
            retCook.Expires = cook.Expires;
            retCook.HttpOnly = cook.HttpOnly;
            retCook.Path = cook.Path;
            retCook.Secure = cook.Secure; // Redundant, but preserved for easy maintenance
            if (cook.HasKeys)
            {
                int i;
                for (i = 0; i <= cook.Values.AllKeys.Length - 1; i++)
                {
                    retCook.Values[cook.Values.AllKeys[i]] = cook.Values[i];
                }
            }
            else
            {
                retCook.Value = cook.Value;
            }
            return retCook;
        }
        /// <summary>
        /// Uses a SameSite property on HttpCookie when reflection finds one, mapping None, Lax and
        /// Strict to 0, 1 and 2; a name outside that table throws KeyNotFoundException. Without the
        /// property, the attribute is carried in Path: "/" becomes "/; SameSite=Lax", and an
        /// existing SameSite token is rewritten in place as " SameSite= " followed by the value.
        /// </summary>
        private static void SetSameSiteAttribute(HttpCookie cookie, string sameSiteValue)
        {
            //Set the SameSite property values
            var sameSitePropertyDictionary = new Dictionary<string, int>
            {
                { "None", 0 },
                { "Lax", 1 },
                { "Strict",2 }
            };
            //get cookie value by reflection 
            PropertyInfo sameSiteProperty = cookie.GetType().GetProperty("SameSite");
            //set cookie value by reflection
            if (sameSiteProperty != null)
            {
                sameSiteProperty.SetValue(cookie, sameSitePropertyDictionary[sameSiteValue]);
            }
            else
            {
                if (cookie.Path.Contains("SameSite="))
                {
                    string[] tokens = cookie.Path.Split(';');
                    for (int i = 0; i < tokens.Length; i++)
                    {
                        if (tokens[i].Trim().StartsWith("SameSite=", StringComparison.InvariantCulture))
                        {
                            tokens[i] = " SameSite= " + sameSiteValue;
                        }
                    }
                    cookie.Path = string.Join(";", tokens);
                }
                else
                {
                    cookie.Path += "; SameSite=" + sameSiteValue;
                }
            }
        }
        private void ClearIsAdmin()
        {
			// Admin flags are cleared only with in-process session state.
			if (HttpContext.Current != null && HttpContext.Current.Session != null && HttpContext.Current.Session.Mode == SessionStateMode.InProc && HttpContext.Current.Session != null)
			{
				HttpContext.Current.Session["IsInitAdminCommon"] = null;
				HttpContext.Current.Session["IsAdminCommon"] = null;
			}
        }
        /// <summary>
        /// This gets a user based upon the authentication token..
        /// </summary>
        /// <param name="authenticationToken">the token valued</param>
        /// <param name="requestInfo"></param>
        /// <returns></returns>
        private static UserData GetUserByToken(string authenticationToken, EkRequestInformation requestInfo)
        {
            // The session's current user is used when its token matches. Otherwise the user is
            // looked up by token as the internal admin on a cloned request, so the caller's own
            // request information keeps its ids.
            UserData user = null;

            if (HttpContext.Current != null && HttpContext.Current.Session != null)
            {
                user = UserContext.GetCurrentUser();

                if (user.AuthenticationToken != authenticationToken)
                {
                    user = null;
                }
            }

            if (user == null || string.IsNullOrEmpty(user.AuthenticationToken))
            {
                IUser userService = ObjectFactory.GetUser(requestInfo.Clone() as EkRequestInformation);
                userService.RequestInformation.CallerId = EkConstants.InternalAdmin;
                userService.RequestInformation.UserId = EkConstants.InternalAdmin;
                user = userService.GetItemByToken(authenticationToken);
            }

            return user;
        }

        /// <summary>
        /// True when the given sign-in number (not 0) is the one the user's sign-in stored, or the
        /// token is the user's own unexpired authentication token.
        /// </summary>
        private bool IsSignInStored(long userId, int loginNumber, string authenticationToken)
        {
            // Looks the user up as the internal admin on a cloned request. A sign-in number of 0
            // never matches, and LoginIdentification is compared as text. Example: user 42 with
            // LoginIdentification "7" passes for 7; for 9 it passes only if the token resolves to
            // user 42.
            IUser userService = ObjectFactory.GetUser(this._requestInformation.Clone() as EkRequestInformation);
            userService.RequestInformation.CallerId = EkConstants.InternalAdmin;
            userService.RequestInformation.UserId = EkConstants.InternalAdmin;
            UserData user = userService.GetItem(userId);
            if (user != null && loginNumber != 0 && user.LoginIdentification == loginNumber.ToString())
            {
                return true;
            }
            UserData tokenUser = string.IsNullOrEmpty(authenticationToken) ? null : userService.GetItemByToken(authenticationToken);
            return tokenUser != null && tokenUser.Id == userId;
        }

        /// <summary>
        /// This GetCurrency is for resource chains that would occur during the RequestInformationManager.InitializeRequestInformation
        /// </summary>
        /// <param name="theCurrencyId"></param>
        /// <param name="theRequestInfo"></param>
        /// <returns></returns>
        private CurrencyData GetCurrencyById(int theCurrencyId, EkRequestInformation theRequestInfo)
        {
            // Currencies are cached per id in the runtime cache for 10 minutes from first load and
            // are shared by all requests. Cache.Add leaves an existing entry in place and throws
            // ArgumentNullException when the lookup returns null.
            string cacheKey = "tellaraCurrency_" + theCurrencyId.ToString();
            int cacheTime = 10;

            CurrencyData requestedCurrency = HttpRuntime.Cache[cacheKey] as CurrencyData;

            if (requestedCurrency == null)
            {
                requestedCurrency = ObjectFactory.GetCurrency(theRequestInfo).GetItem(theCurrencyId);
                HttpRuntime.Cache.Add(cacheKey, requestedCurrency, null, DateTime.UtcNow.AddMinutes(cacheTime), System.Web.Caching.Cache.NoSlidingExpiration, System.Web.Caching.CacheItemPriority.Normal, null);
            }
            return requestedCurrency;
        }

	}
}
