/*
 * Builds one tracking event for the current web request and posts it to a profile tracking
 * provider. MapTrackingData must run first: it fills a default request from the signed-in user,
 * the session and two long-lived cookies, then overlays values from the caller's
 * ProfileStoreTrackingRequest and the page. SendTrackingRequest then posts that stored request and
 * logs the outcome. The provider lives in a static field shared by every instance, while the
 * tracking data and the admin flag belong to each instance.
 */
using System;
using System.Collections.Generic;
using System.Configuration;
using System.Net;
using System.Web;
using System.Web.UI;
using EPiServer.Profiles.Core;
using Jallavik.Cms.Controls.ProfileStore;
using Jallavik.Cms.Instrumentation;
using Newtonsoft.Json;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls.ProfileStore
{
    /// <summary>
    /// Tracking service responsible for injecting data in the track request about the current user and session.
    /// </summary>
    public class ProfileStoreTrackingService
    {
        /// <summary>
        /// Shared by all instances and created on first use by the ProfileTrackingProvider getter,
        /// so every request reuses one provider and its HttpClient.
        /// </summary>
        private static IProfilesTrackingProvider _profileTrackingProvider;
        private const string DeviceIdCookieKey = "__JallavikProfileStoreDeviceId__";
        private const string LastUsernameCookieKey = "__JallavikProfileStoreLastUsername__";
        private const string ScopeKey = "jallavik:profiles.ProfileStoreTracking.Scope";

        /// <summary>
        /// Null until MapTrackingData has run; SendTrackingRequest reads it without checking.
        /// </summary>
        private EPiServer.Profiles.Core.TrackDataRequest<object> TrackingData;

        /// <summary>
        /// Set only when a current user exists but is not a membership user; sending is then
        /// skipped.
        /// </summary>
        private bool IsAdminUser { get; set; }

        private IProfilesTrackingProvider ProfileTrackingProvider
        {
            get
            {
                if (_profileTrackingProvider == null)
                {
                    _profileTrackingProvider = new ProfilesTrackingProvider(new ProfilesTrackingConfiguration(),
                        new System.Net.Http.HttpClient()
                    );
                }

                return _profileTrackingProvider;
            }
        }

        public void SendTrackingRequest()
        {
            // Events from non-membership users are never posted.
            if (IsAdminUser)
            {
                return;
            }

            // Reading Result blocks the calling thread until the post completes.
            var response = ProfileTrackingProvider.PostTrackingData(TrackingData, new HttpContextWrapper(HttpContext.Current)).Result;

            // A null response produces no log entry at all.
            if (response == null)
            {
                return;
            }

            // Only 202 Accepted is treated as success; any other status, including other 2xx
            // codes, is logged as an error together with the response body.
            if (response.StatusCode == HttpStatusCode.Accepted)
            {
                // Only these five fields are logged, so the user, device and session identifiers
                // stay out of the log.
                Log.WriteInfo(string.Format("Request sent: {0}", JsonConvert.SerializeObject(new
                {
                    TrackingData.EventType,
                    TrackingData.PageUri,
                    TrackingData.PageTitle,
                    TrackingData.Value,
                    TrackingData.Scope
                })));
            }
            else
            {
                var responseContent = response.Content.ReadAsStringAsync().Result;
                Log.WriteError(string.Format("Fail to send track request. \n\t - Status code: {0}. \n\t - Reason: {1}.",
                                response.StatusCode, responseContent));
            }
        }

        /// <summary>
        /// Map the content data model given by the client to build a track request.
        /// </summary>
        public void MapTrackingData(ProfileStoreTrackingRequest trackingRequest, Page page)
        {
            // Defaults are built first so the custom values applied next can override them.
            TrackingData = GetDefaultTrackingData();
            AddCustomTrackingData(trackingRequest, TrackingData, page);
        }

        /// <summary>
        /// Generate the default tracking data.
        /// </summary>
        private EPiServer.Profiles.Core.TrackDataRequest<object> GetDefaultTrackingData()
        {
            var context = HttpContext.Current;
            var trackingRequest = new EPiServer.Profiles.Core.TrackDataRequest<object>();
            var user = UserContext.GetCurrentUser();
            var shouldCleanupSession = false;
            HttpCookie anonymousCookie;

            // Anonymous visitors get no User and leave the admin flag false.
            if (user != null)
            {
                if (user.IsMemberShip)
                {
                    trackingRequest.User = new EPiServer.Profiles.Core.UserData
                    {
                        Name = user.Username
                    };

                    if (string.IsNullOrWhiteSpace(user.Email))
                    {
                        trackingRequest.User.Email = string.Format("{0}_{1}@members.example", user.Username, user.Id);
                    }
                    else
                    {
                        trackingRequest.User.Email = user.Email;
                    }

                    // The last-username cookie tells whether a different member has signed in on
                    // this browser since the previous event.
                    var lastLoggedUser = context.Request.Cookies.Get(ProfileStoreTrackingService.LastUsernameCookieKey);

                    if (lastLoggedUser != null)
                    {
                        if (lastLoggedUser.Value != user.Username)
                        {
                            shouldCleanupSession = true;
                        }

                        // Any pending response cookie of the same name is removed before the fresh
                        // one is added below.
                        context.Response.Cookies.Remove(ProfileStoreTrackingService.LastUsernameCookieKey);
                    }

                    lastLoggedUser = new HttpCookie(ProfileStoreTrackingService.LastUsernameCookieKey, user.Username);
                    lastLoggedUser.Expires = DateTime.UtcNow.AddYears(2);
                    context.Response.Cookies.Add(lastLoggedUser);
                }
                else
                {
                    IsAdminUser = true;
                }
            }

            // Session state must be available here, because Session is dereferenced directly.
            trackingRequest.SessionId = HttpContext.Current.Session.SessionID;
            anonymousCookie = context.Request.Cookies.Get(ProfileStoreTrackingService.DeviceIdCookieKey);

            if (anonymousCookie == null)
            {
                anonymousCookie = new HttpCookie(ProfileStoreTrackingService.DeviceIdCookieKey, Guid.NewGuid().ToString());
            }
            else
            {
                // The incoming device id is kept but re-added with a renewed expiry, which slides
                // the two-year lifetime forward on every tracked request.
                context.Response.Cookies.Remove(ProfileStoreTrackingService.DeviceIdCookieKey);
            }

            if (shouldCleanupSession)
            {
                // When the member has changed, a new device id replaces the old one so the new
                // member's events are not joined to the previous member's device.
                anonymousCookie = new HttpCookie(ProfileStoreTrackingService.DeviceIdCookieKey, Guid.NewGuid().ToString());
            }

            anonymousCookie.Expires = DateTime.UtcNow.AddYears(2);
            context.Response.Cookies.Add(anonymousCookie);
            
            trackingRequest.DeviceId = anonymousCookie.Value;
            // An empty string is sent when the scope setting is missing or blank.
            trackingRequest.Scope = GetScopeFromConfig();

            return trackingRequest;
        }

        private void AddCustomTrackingData(ProfileStoreTrackingRequest trackingRequest, EPiServer.Profiles.Core.TrackDataRequest<object> trackingData, Page page)
        {
            var context = HttpContext.Current;

            // A non-blank custom type wins; otherwise the enum name of TrackingType becomes the
            // event type.
            trackingData.EventType = string.IsNullOrWhiteSpace(trackingRequest.CustomTrackingType) ? trackingRequest.TrackingType.ToString() : trackingRequest.CustomTrackingType;
            // Without a supplied page URI, the absolute URL of the current request is used.
            trackingData.PageUri = string.IsNullOrWhiteSpace(trackingRequest.PageUri) ? MapDomainToUrl(context.Request.RawUrl) : trackingRequest.PageUri;

            if (string.IsNullOrWhiteSpace(trackingRequest.Value))
            {
                // Runs after EventType and PageUri are set, because the derived text depends on
                // both.
                trackingData.Value = SetValueByTrackingType(trackingData.EventType, trackingData.PageUri);
            }
            else
            {
                trackingData.Value = trackingRequest.Value;
            }

            // Title precedence is the request's title, then page.Title, then the header title; if
            // all are blank, PageTitle is left unset.
            if (string.IsNullOrWhiteSpace(trackingRequest.PageTitle))
            {
                if (string.IsNullOrWhiteSpace(page.Title))
                {
                    if (page.Header != null && !string.IsNullOrWhiteSpace(page.Header.Title))
                    {
                        trackingData.PageTitle = page.Header.Title;
                    }
                }
                else
                {
                    trackingData.PageTitle = page.Title;
                }
            }
            else
            {
                trackingData.PageTitle = trackingRequest.PageTitle;
            }

            if (trackingRequest.User != null)
            {
                // A user supplied by the caller replaces the member data derived from the session.
                trackingData.User = trackingRequest.User;
            }

            // EventTime and RemoteAddress are copied even when empty or default, unlike User and
            // Payload, which are kept if the caller leaves them null.
            trackingData.EventTime = trackingRequest.EventTime;

            if (trackingRequest.Payload != null)
            {
                trackingData.Payload = trackingRequest.Payload;
            }

            trackingData.RemoteAddress = trackingRequest.RemoteAddress;
        }

        private string MapDomainToUrl(string url)
        {
            var request = HttpContext.Current.Request;
            var baseUri = new Uri(new Uri(request.Url.Scheme + Uri.SchemeDelimiter + request.Url.Host + (request.Url.IsDefaultPort ? "" : ":" + request.Url.Port)), url);

            return baseUri.AbsoluteUri;
        }

        private string SetValueByTrackingType(string eventType, string pageUri)
        {
            TrackingType trackingTypeEnum;
            
            // Parsing ignores case; text that names no enum member falls back to "User viewed"
            // followed by the raw event type.
            if (!Enum.TryParse(eventType, true, out trackingTypeEnum))
            {
                return string.Format("User viewed {0}.", eventType);
            }

            switch (trackingTypeEnum)
            {
                case TrackingType.Attribute:
                    return "Viewed contents matching a specific attribute.";
                case TrackingType.Basket:
                    return "Modified the cart.";
                case TrackingType.Brand:
                    return "Viewed products of a specific brand.";
                case TrackingType.Category:
                    return "Viewed products of a specific category.";
                case TrackingType.Checkout:
                    return "Visited the checkout page.";
                case TrackingType.Home:
                    return "Visited the start page.";
                case TrackingType.Order:
                    return "Placed an order.";
                case TrackingType.Other:
                    // Only the Other type includes the page URI in its description.
                    return string.Format("Visited page {0}.", pageUri);
                case TrackingType.Product:
                    return "Viewed a product.";
                case TrackingType.SearchResults:
                    return "Searched for contents.";
                case TrackingType.Wishlist:
                    return "Modified the wishlist.";
                default:
                    // Reached by parsed values that have no case above, such as a numeric string
                    // that matches no defined member.
                    return string.Format("User viewed {0}.", trackingTypeEnum);
            }
        }

        private string GetScopeFromConfig()
        {
            var appSettings = ConfigurationManager.AppSettings;

            // Blank and missing settings are both reduced to an empty string.
            if (string.IsNullOrWhiteSpace(appSettings[ProfileStoreTrackingService.ScopeKey]))
            {
                return "";
            }

            return appSettings[ProfileStoreTrackingService.ScopeKey];
        }
    }
}
