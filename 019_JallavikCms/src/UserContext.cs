/*
 * Gives request code access to facts about the current visitor: the user record, matching device
 * configurations, the device width breakpoint, IP, geo-location, organization, referrer and
 * pricebook ids. UserContext reads the ASP.NET session, which is null outside an HTTP context or
 * when the context has no session. Most lookups then return null or an empty value. For each item
 * it first checks UserContextCacheManager and otherwise queries a service, storing the result
 * under the session id. UserContextCacheManager keeps static dictionaries keyed by session id that
 * every request in the process shares, each locked on itself. Device data instead lives in the
 * per-request cache under one fixed key, and breakpoints live in a process-wide list.
 */
namespace Jallavik.Cms
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.ComponentModel;
    using System.Web;
    using System.Configuration;
    using System.Collections.Specialized;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Cache;
    using Jallavik.Cms.User;
    using Jallavik.Cms.Device;
    using Microsoft.Practices.Unity;
    using Jallavik.Cms.Settings.Mobile;

    /// <summary>
    /// Encapsulates request-specific, user related information.
    /// </summary>
    public static class UserContext
    {
        /// <summary>
        /// Process-wide list shared by every request. GetCurrentUserDeviceBreakpoints fills it on
        /// first use while it is empty, and ReloadDeviceBreakpointCache replaces its contents; both
        /// fill it while holding a lock on the list itself.
        /// </summary>
        private static System.Collections.Generic.List<DeviceBreakpointData> AllBreakPoints = new System.Collections.Generic.List<DeviceBreakpointData>();

        /// <summary>
        /// Null when there is no current HttpContext, or when that context has no session; every
        /// session-backed member below checks this before touching session state.
        /// </summary>
        private static System.Web.SessionState.HttpSessionState Session
        {
            get
            {
                if (System.Web.HttpContext.Current != null)
                {
                    return System.Web.HttpContext.Current.Session;
                }

                return null;
            }
        }

        /// <summary>
        /// Provides the logging in user's IP address.
        /// </summary>
        public static string IP
        {
            get
            {
                // An IP stored in the session by OverrideIP or GetCurrentUserLocationInfo wins.
                // The request's UserHostAddress is used only when the session holds none and the
                // context is valid. The getter never writes its fallback back into the session.
                string ip = ((Session != null ? Session[UserContextCacheManager.JallavikUserLocationIPSessionKey] : null) as string);
                if (EkFunctions.IsContextValid() && string.IsNullOrEmpty(ip))
                {
                    ip = HttpContext.Current.Request.UserHostAddress.ToString();
                }

                return ip;
            }

            // Private: only OverrideIP and GetCurrentUserLocationInfo write it, and without a
            // session the value is dropped.
            private set
            {
                if (Session != null)
                {
                    Session[UserContextCacheManager.JallavikUserLocationIPSessionKey] = value;
                }
            }
        }

        public static string CurrentUsername
        {
            get
            {
                if (Session == null)
                {
                    return null;
                }

                // Null when nothing is stored under the key or when the stored value is not a
                // string.
                return Session[UserContextCacheManager.JallavikUsernameSessionKey] as String;
            }

            set
            {
                if (Session != null)
                {
                    Session[UserContextCacheManager.JallavikUsernameSessionKey] = value as String;
                }
            }
        }

        /// <summary>
        /// Fetches information about the current user (the one making the request).
        /// </summary>
        /// <returns></returns>
        public static UserData GetCurrentUser()
        {
            if (Session != null)
            {
                string sessionId = Session.SessionID;
                UserData user = UserContextCacheManager.GetCurrentUser(sessionId);
                // A cached user is reused only while its Username equals the session's
                // CurrentUsername; otherwise the user is reloaded below.
                if (user != null && user.Username == CurrentUsername)
                {
                    return user;
                }

                IUser userService = ObjectFactory.GetUser();
                string username = CurrentUsername;
                // When the session holds no username, the logged-in username from the user
                // service's request information is used instead.
                if (string.IsNullOrEmpty(username))
                {
                    username = userService.RequestInformation.LoggedInUsername;
                }

                // A user is only looked up when there is a username and a non-zero UserId;
                // otherwise null is returned without touching the session.
                if (string.IsNullOrEmpty(username) || userService.RequestInformation.UserId == 0L)
                {
                    return null;
                }

                if (userService.RequestInformation.UserId > 0)
                {
                    // The record is loaded by the request's UserId, not by the username checked
                    // above.
                    user = userService.GetItem(userService.RequestInformation.UserId);
                }

                if (user != null)
                {
                    // A successful load replaces any earlier entry for this session, so later
                    // calls in the same session hit the cache at the start of this method.
                    UserContextCacheManager.SetCurrentUser(sessionId, user);
                    return user;
                }

                // forcing session to end on account deletion by admin, causes exceptions on user dashboard due to bad username.
                Session.Clear();
                Session.Abandon();
            }

            // Reached when there is no session, and after the session has been cleared and
            // abandoned because the UserId lookup returned nothing.
            return null;
        }

        /// <summary>
        /// Provides the logging in user's Device configuration.
        /// </summary>
        public static List<CmsDeviceConfigurationData> GetCurrentUserDevice(bool useCache)
        {
            // Delegates to the parameterless overload, which caches per request.
            return GetCurrentUserDevice();
        }

        public static List<CmsDeviceConfigurationData> GetCurrentUserDevice()
        {
            // Looks in the per-request cache first; on a miss it loads all device configurations
            // ordered by Id ascending, keeps those that match the request's device and caches that
            // list for the rest of the request. Without a session, null is returned.
            List<CmsDeviceConfigurationData> deviceConfiguration = null;

            if (Session != null)
            {
                deviceConfiguration = UserContextCacheManager.GetCurrentUserDevice();
                if (deviceConfiguration == null)
                {
                    var m_refDevice = ObjectFactory.GetDeviceConfiguration();
                    var deviceModel = m_refDevice.RequestInformation.DeviceModel;
                    var deviceOs = m_refDevice.RequestInformation.DeviceOs;
                    var deviceCriteria = new CmsDeviceConfigurationCriteria();

                    deviceCriteria.OrderByField = Jallavik.Cms.Device.CmsDeviceConfigurationProperty.Id;
                    deviceCriteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;

                    // Gets all matching devices.
                    deviceConfiguration = m_refDevice.GetList(deviceCriteria).FindAll(delegate(CmsDeviceConfigurationData devItem)
                    {
                        // A configuration matches in any of three ways. Its Models contain the
                        // request's DeviceOs or DeviceModel. Or the request model is non-empty and
                        // not DesktopComputer, and the name without spaces equals MobilePhone, so
                        // a model listed nowhere still matches a configuration named "Mobile
                        // Phone". Or the request model is DesktopComputer and the name equals
                        // DesktopComputer exactly.
                        return (devItem.Models.Contains(deviceOs) || devItem.Models.Contains(deviceModel) || (deviceModel != string.Empty && deviceModel != EkEnumeration.DefaultDeviceModels.DesktopComputer.ToString() && devItem.Name.Replace(" ", string.Empty) == EkEnumeration.DefaultDeviceModels.MobilePhone.ToString()) || (deviceModel == EkEnumeration.DefaultDeviceModels.DesktopComputer.ToString() && devItem.Name == EkEnumeration.DefaultDeviceModels.DesktopComputer.ToString()));
                    });

                    if (deviceConfiguration != null)
                    {
                        // Stored under the single request-cache key, so later calls in the same
                        // request skip the query.
                        UserContextCacheManager.SetCurrentUserDevice(deviceConfiguration);
                        return deviceConfiguration;
                    }
                }
            }

            return deviceConfiguration;
        }

        /// <summary>
        /// Picks the first breakpoint, in the order the repository returned them, whose Width is at
        /// least the target width. For a non-desktop request the target is DeviceResWidth. If that
        /// gives no match, it uses the "width" parameter of a device-preview referrer. With widths
        /// 480, 768 and 1024 in that order, 600 gives 768 and 1200 gives null.
        /// </summary>
        public static DeviceBreakpointData GetCurrentUserDeviceBreakpoints()
        {
            const string previewProxyPath = "mobiledevicepreview/deviceviewproxy.aspx";
            var repo = ObjectFactory.GetDeviceBreakpointManager();
            var requestInfo = repo.RequestInformation;

            lock (AllBreakPoints)
            {
                // Loaded only while empty; a repository that returns no breakpoints is therefore
                // queried again on each call.
                if (AllBreakPoints.Count == 0)
                {
                    AllBreakPoints.AddRange(repo.GetList(new DeviceBreakpointCriteria()));
                }
            }

            DeviceBreakpointData returnData = null;
            int targetWidth = 0;
            if (!String.IsNullOrEmpty(requestInfo.DeviceModel) && requestInfo.DeviceModel != EkEnumeration.DefaultDeviceModels.DesktopComputer.ToString())
            {
                int reqWidth = -1;
                int reqHeight = -1;
                // TryParse writes 0 on failure, replacing the -1 start values, so an unparsable
                // width gives 0 and the lookup below is skipped.
                int.TryParse(requestInfo.DeviceResWidth, out reqWidth);
                int.TryParse(requestInfo.DeviceResHeight, out reqHeight);
                targetWidth = reqWidth;
                if (targetWidth > 0)
                {
                    lock (AllBreakPoints)
                    {
                        returnData = AllBreakPoints.FirstOrDefault(x => x.Width >= targetWidth);
                    }
                }
            }

            var refer = HttpContext.Current.Request.UrlReferrer;
            // This fallback runs only when the device width found nothing and the lower-cased
            // referrer URL contains the preview proxy path.
            if (returnData == null && HttpContext.Current.Request.UrlReferrer != null && !String.IsNullOrEmpty(HttpContext.Current.Request.UrlReferrer.AbsoluteUri) && HttpContext.Current.Request.UrlReferrer.AbsoluteUri.ToLower().Contains(previewProxyPath))
            {
                // The leading "?" is removed because the HttpRequest constructor takes the query
                // string without it; for a referrer ending in deviceviewproxy.aspx?width=768 this
                // leaves width=768.
                var query = HttpContext.Current.Request.UrlReferrer.Query.StartsWith("?") ? refer.Query.Substring(1) : refer.Query;
                // HttpRequest is built only to parse the referrer's query string, so req["width"]
                // reads that parameter; for width=768 the first breakpoint with Width of at least
                // 768 is returned.
                var req = new HttpRequest(refer.Segments.Last(), refer.GetLeftPart(UriPartial.Authority), query);
                int previewWidth = 0;
                if (int.TryParse(req["width"], out previewWidth))
                {
                    returnData = AllBreakPoints.FirstOrDefault(x => x.Width >= previewWidth);
                }
            }

            return returnData;
        }

        public static void ReloadDeviceBreakpointCache()
        {
            var repo = ObjectFactory.GetDeviceBreakpointManager();

            // Clear and refill happen under one lock, so other code that locks on the list never
            // sees it half-loaded.
            lock (AllBreakPoints)
            {
                AllBreakPoints.Clear();
                AllBreakPoints.AddRange(repo.GetList(new DeviceBreakpointCriteria()));
            }
        }
        /// <summary>
        /// Provides the logging in user's IP Geo Location.
        /// </summary>
        /// <returns></returns>
        public static UserLocationData GetCurrentUserLocationInfo()
        {
            UserLocationData locationData = null;

            if (Session != null)
            {

                // A location already stored for this session is returned without a new lookup.
                locationData = UserContextCacheManager.GetCurrentUserLocationInfo(Session.SessionID);
                if (locationData != null)
                {
                    return locationData;
                }

                try
                {
                    // The resolved IP is written back into the session through the private setter,
                    // so later IP reads return it, and that IP is then geolocated.
                    string ip = IP;
                    if (EkFunctions.IsContextValid())
                    {
                        if (String.IsNullOrEmpty(IP))
                        {
                            ip = HttpContext.Current.Request.UserHostAddress.ToString();
                        }
                    }
                    IP = ip;
                    locationData = GetLocationInfo(IP);
                }
                catch
                {
                    throw;
                }
            }
            return locationData;
        }

        /// <summary>
        /// Provides the logging in user's recent Website visited.
        /// </summary>
        /// <returns></returns>
        public static UserReferrerData GetReferrer()
        {
            UserReferrerData referrerData = null;
            if (Session != null)
            {
                try
                {
                    string sessionId = Session.SessionID;
                    string hostName = "";
                    string referalUrl = "";
                    string referalHostName = "";
                    // Starts from the referrer already stored for this session, which is returned
                    // unchanged when the current request has no usable referrer.
                    referrerData = UserContextCacheManager.GetCurrentUserReferrer(sessionId);

                    if (EkFunctions.IsContextValid() && HttpContext.Current.Request.UrlReferrer != null)
                    {
                        hostName = HttpContext.Current.Request.Url.Host;
                        referalUrl = HttpContext.Current.Request.UrlReferrer.OriginalString;
                        // A referrer that Uri cannot parse throws here; the empty catch below
                        // swallows it, leaving the stored referrer or the empty default as the
                        // result.
                        referalHostName = new Uri(referalUrl).Host;

                        // Only referrers from another host are recorded, and only when no referrer
                        // with a non-empty Url is stored yet, so the first external referrer in a
                        // session is kept and later ones are ignored.
                        if (!String.IsNullOrEmpty(referalHostName) && referalHostName != hostName)
                        {
                            if (referrerData == null ||
                                (referrerData != null && String.IsNullOrEmpty(referrerData.Url)))
                            {
                                referrerData = new UserReferrerData(referalUrl);
                                UserContextCacheManager.SetCurrentUserReferrer(sessionId, referrerData);
                            }
                        }
                    }
                }
                catch
                {
                }
            }

            if (referrerData == null)
            {
                // Return an empty object if Referrer Url is an empty string.
                referrerData = new UserReferrerData("");
            }

            return referrerData;
        }

        public static UserLocationData GetLocationInfo(string ip)
        {
            UserLocationData locationData = null;

            // An empty or unparsable IP gets no lookup and returns null.
            if (IsValidIP(ip))
            {
                // Reads the "GeoIpLocations" config section as name/value pairs; without that
                // section, null is returned.
                NameValueCollection inConfig = (NameValueCollection)ConfigurationManager.GetSection("GeoIpLocations");
                if (inConfig != null)
                {
                    // The city database is the gate: organization and domain are only filled in
                    // when the city lookup returned data.
                    if (!string.IsNullOrEmpty(inConfig["GeoIpCityDatabase"]))
                    {
                        // The database path is mapped through EkFunctions.TellaraMapPath, and a
                        // new LookupService is opened on every call.
                        LookupService cl = new LookupService(EkFunctions.TellaraMapPath(inConfig["GeoIpCityDatabase"]), LookupService.GEOIP_STANDARD);
                        locationData = cl.getLocation(ip);
                    }

                    if (locationData != null)
                    {
                        if (!string.IsNullOrEmpty(inConfig["GeoIpOrgDatabase"]))
                        {
                            LookupService cl = new LookupService(EkFunctions.TellaraMapPath(inConfig["GeoIpOrgDatabase"]), LookupService.GEOIP_STANDARD);
                            locationData.Organization = cl.getOrg(ip);
                        }

                        if (!string.IsNullOrEmpty(inConfig["GeoIpDomainDatabase"]))
                        {
                            LookupService cl = new LookupService(EkFunctions.TellaraMapPath(inConfig["GeoIpDomainDatabase"]), LookupService.GEOIP_STANDARD);
                            // Domain is read with getOrg against the domain database file, so the
                            // value depends on which file GeoIpDomainDatabase names.
                            locationData.Domain = cl.getOrg(ip);
                        }
                    }
                }
            }
            return locationData;
        }

        /// <summary>
        /// Fetches information about the Organization the current user is associated with.
        /// </summary>
        /// <returns></returns>
        public static UserOrganizationData GetCurrentOrganization()
        {
            UserOrganizationData userOrganization = null;
            if (Session != null)
            {
                string sessionId = Session.SessionID;
                // An organization already stored for this session is returned without a new
                // lookup.
                userOrganization = UserContextCacheManager.GetCurrentUserOrganization(sessionId);
                if (userOrganization != null)
                {
                    return userOrganization;
                }

                try
                {
                    // The organization name from the current location is the lookup key; with no
                    // location data, the key stays the empty string.
                    UserLocationData locationInfo = GetCurrentUserLocationInfo();
                    IUserOrganization userOrgService = ObjectFactory.GetUserOrganization();
                    string organizationId = "";
                    if (locationInfo != null)
                    {
                        organizationId = locationInfo.Organization;
                    }
                    userOrganization = userOrgService.GetItem(organizationId); // Lookup Org by IP ISP Name.
                    if (userOrganization != null)
                    {
                        // Only non-null results are stored, so a failed lookup runs again on the
                        // next call.
                        UserContextCacheManager.SetCurrentUserOrganization(sessionId, userOrganization);
                        return userOrganization;
                    }
                }
                catch
                {
                    throw;
                }
            }
            return userOrganization;
        }

        /// <summary>
        /// Gets/Sets pricebook association from Visitor Acquisition source.
        /// </summary>
        /// <returns></returns>
        public static void SetCurrentUserPricebookId(long pricebookId)
        {
           // Stores a one-element list, replacing any list already kept for this session.
           SetCurrentUserPricebookIdList(new List<long>() { pricebookId });
        }
        public static void SetCurrentUserPricebookIdList(List<long> pricebookIds)
        {
            if (Session != null)
            {
                // The list reference itself is stored, so later changes the caller makes to it are
                // seen by readers. Without a session nothing is stored.
                UserContextCacheManager.SetCurrentUserPricebookIdList(Session.SessionID, pricebookIds); 
            }
        }

        public static long GetCurrentUserPricebookId()
        {
            List<long> pricebookIds = GetCurrentUserPricebookIdList();
            // The first stored id counts as the current pricebook; -1 means no session, nothing
            // stored, or an empty list.
            if (pricebookIds != null && pricebookIds.Count > 0)
                return pricebookIds[0];

            return -1;
        }

        public static List<long> GetCurrentUserPricebookIdList()
        {
            List<long> pricebookIds = null;
            if (Session != null)
            {
                pricebookIds = UserContextCacheManager.GetCurrentUserPricebookIdList(Session.SessionID);
                return pricebookIds;
            }
            return pricebookIds;
        }

        /// <summary>
        /// Clear the current context cache (eg., if the user is logging out).
        /// </summary>
        public static void ClearData()
        {
            if (Session != null)
            {
                // Removes the user, pricebook, location, device and organization entries for this
                // session; the stored referrer is kept.
                UserContextCacheManager.ClearData(Session.SessionID);
            }
        }

        /// <summary>
        /// Override IP for testing
        /// </summary>
        /// <param name="ip"></param>
        [EditorBrowsable(EditorBrowsableState.Never)]
        public static void OverrideIP(string ip)
        {
            // An IP that does not parse is ignored completely, leaving the session IP and cached
            // location as they were.
            if (IsValidIP(ip))
            {
                IP = ip;
                if (Session != null)
                {
                    // Clear previously user location IP cached data if any.
                    UserContextCacheManager.ClearLocationData(Session.SessionID);
                }
            }
        }

        private static bool IsValidIP(string ip)
        {
            System.Net.IPAddress ipOut;
            System.Net.IPAddress.TryParse(ip, out ipOut);
            if (ipOut == null)
            {
                return false;
            }
            return true;
        }
    }

    /// <summary>
    /// Static dictionaries shared by every request in the process hold per-session values keyed by
    /// session id; entries stay until one of the Clear methods removes them. Each dictionary is
    /// read and written under a lock on itself. Device data is the exception and lives in
    /// RequestCache, which is per request.
    /// </summary>
    internal static class UserContextCacheManager
    {
        /// <summary>
        /// A single fixed key: device data is kept per request, not per session.
        /// </summary>
        private const string UserContextDeviceDataCacheId = "USER_CONTEXT_DEVICE_DATA_CACHE_ID";

        #region Session Keys
        /// <summary>
        /// Session keys that UserContext uses for the username and the IP it reads and writes.
        /// </summary>
        public const string JallavikUsernameSessionKey = "JallavikUsername";
        public const string JallavikUserLocationIPSessionKey = "JallavikUserLocationIP";
        #endregion Session Keys

        /// <summary>
        /// The 100 is only the starting capacity; the dictionaries grow as more sessions are added.
        /// </summary>
        private static Dictionary<string, UserData> currentUsers = new Dictionary<string, UserData>(100);
        private static Dictionary<string, UserLocationData> currentUsersLocationData = new Dictionary<string, UserLocationData>(100);
        private static Dictionary<string, UserOrganizationData> currentUserOrganizationData = new Dictionary<string, UserOrganizationData>(100);
        private static Dictionary<string, List<long>> currentUserPricebookIds = new Dictionary<string, List<long>>();
        private static Dictionary<string, UserReferrerData> currentUserReferrer = new Dictionary<string, UserReferrerData>();

        #region User Methods
        public static UserData GetCurrentUser(string sessionId)
        {
            lock (currentUsers)
            {
                UserData returnVal = null;
                // TryGetValue leaves returnVal null when the session has no entry.
                currentUsers.TryGetValue(sessionId, out returnVal);
                return returnVal;
            }
        }

        public static void SetCurrentUser(string sessionId, UserData user)
        {
            lock (currentUsers)
            {
                // The indexer adds or overwrites, so setting twice for one session keeps only the
                // last user.
                currentUsers[sessionId] = user;
            }
        }

        public static UserLocationData GetCurrentUserLocationInfo(string sessionId)
        {
            lock (currentUsersLocationData)
            {
                UserLocationData returnVal = null;
                currentUsersLocationData.TryGetValue(sessionId, out returnVal);
                return returnVal;
            }
        }

        public static void SetCurrentUserLocationInfo(string sessionId, UserLocationData userLocationData)
        {
            lock (currentUsersLocationData)
            {
                currentUsersLocationData[sessionId] = userLocationData;
            }
        }


        public static List<CmsDeviceConfigurationData> GetCurrentUserDevice()
        {
            return RequestCache<List<CmsDeviceConfigurationData>>.Get(UserContextDeviceDataCacheId);
        }

        public static void SetCurrentUserDevice(List<CmsDeviceConfigurationData> userDeviceData)
        {
            RequestCache<List<CmsDeviceConfigurationData>>.Insert(UserContextDeviceDataCacheId, userDeviceData);
        }

        public static UserOrganizationData GetCurrentUserOrganization(string sessionId)
        {
            lock (currentUserOrganizationData)
            {
                UserOrganizationData returnVal = null;
                currentUserOrganizationData.TryGetValue(sessionId, out returnVal);
                return returnVal;
            }
        }

        public static void SetCurrentUserOrganization(string sessionId, UserOrganizationData userOrganizationData)
        {
            lock (currentUserOrganizationData)
            {
                currentUserOrganizationData[sessionId] = userOrganizationData;
            }
        }

        public static List<long> GetCurrentUserPricebookIdList(string sessionId)
        {
            lock (currentUserPricebookIds)
            {
                List<long> returnVal = null;
                currentUserPricebookIds.TryGetValue(sessionId, out returnVal);
                return returnVal;
            }
        }

        public static void SetCurrentUserPricebookIdList(string sessionId, List<long> pricebookids)
        {
            lock (currentUserPricebookIds)
            {
                currentUserPricebookIds[sessionId] = pricebookids;
            }
        }

        public static UserReferrerData GetCurrentUserReferrer(string sessionId)
        {
            lock (currentUserReferrer)
            {
                UserReferrerData returnVal = null;
                currentUserReferrer.TryGetValue(sessionId, out returnVal);
                return returnVal;
            }
        }

        public static void SetCurrentUserReferrer(string sessionId, UserReferrerData userReferrerData)
        {
            lock (currentUserReferrer)
            {
                currentUserReferrer[sessionId] = userReferrerData;
            }
        }
        #endregion // User Methods

        #region CLEAR
        /// <summary>
        /// Clear Runtime cache
        /// </summary>
        /// <param name="sessionId">a Session Identifier to clear from dictionary of keys</param>
        public static void ClearData(string sessionId)
        {
            ClearUserData(sessionId);
            ClearLocationData(sessionId);
            // The sessionId argument does not select an entry here; the one request-cache key is
            // dropped.
            ClearDeviceData(sessionId);
            ClearOrganizationData(sessionId);
        }

        public static void ClearUserData(string sessionId)
        {
            lock (currentUsers)
            {
                currentUsers.Remove(sessionId);
                // The pricebook lock is taken while the currentUsers lock is held, so the order is
                // currentUsers then currentUserPricebookIds.
                ClearPricebookIds(sessionId);
            }
        }

        public static void ClearLocationData(string sessionId)
        {
            lock (currentUsersLocationData)
            {
                currentUsersLocationData.Remove(sessionId);
            }
        }

        public static void ClearDeviceData(string sessionId)
        {
            // Drops the single request-cache key whatever sessionId is passed.
            RequestCache<List<CmsDeviceConfigurationData>>.Invalidate(UserContextDeviceDataCacheId);
        }

        public static void ClearOrganizationData(string sessionId)
        {
            lock (currentUserOrganizationData)
            {
                currentUserOrganizationData.Remove(sessionId);
            }
        }

        public static void ClearPricebookIds(string sessionId)
        {
            lock (currentUserPricebookIds)
            {
                currentUserPricebookIds.Remove(sessionId);
            }
        }

        /// <summary>
        /// ClearData does not call this, so referrer entries remain after ClearData.
        /// </summary>
        public static void ClearReferrer(string sessionId)
        {
            lock (currentUserReferrer)
            {
                currentUserReferrer.Remove(sessionId);
            }
        }

        #endregion
    }
}
