/*
 * Tests device detection inside the site's hosted application domain. DeviceProbe builds an
 * HttpContext for a request carrying the given user agent and attaches an in-process session
 * holding an EkRequestInformation with detection on or off. It makes that context current and asks
 * the ObjectFactory's request information provider for the request information. The device model,
 * OS and type come back as strings, and HttpContext.Current is cleared afterwards, so one call
 * leaves no context for the next.
 */
using System.IO;
using System.Web;
using System.Web.Hosting;
using System.Web.SessionState;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class DeviceDetectionTests
    {
        /// <summary>
        /// Lazy, so the site domain is started once for both tests, and only when first used.
        /// </summary>
        private static readonly System.Lazy<DeviceProbe> Site = new System.Lazy<DeviceProbe>(() => SiteDomain.Start<DeviceProbe>());

        private const string Phone = "Mozilla/5.0 (iPhone; CPU iPhone OS 13_2_3 like Mac OS X) AppleWebKit/605.1.15 (KHTML, like Gecko) Version/13.0.3 Mobile/15E148 Safari/604.1";

        /// <summary>
        /// A visitor whose session holds request information with device detection on: the site's
        /// request information (RequestInformationManager) reads the device from the request's user
        /// agent through the site's IDeviceInfoProvider.
        /// </summary>
        [Fact]
        public void TheRequestInformationHoldsTheDeviceOfAMobileUserAgent()
        {
            string[] device = Site.Value.Device(Phone, true);

            // The type is that of the default device models' MobilePhone.
            Assert.Equal(new[] { "iPhone", "iOS", "6" }, device);
        }

        /// <summary>With device detection off, no device is read from the user agent.</summary>
        [Fact]
        public void WithDeviceDetectionOffTheRequestHasNoDevice()
        {
            // With detection off, all three device fields are empty strings.
            Assert.Equal(new[] { string.Empty, string.Empty, string.Empty }, Site.Value.Device(Phone, false));
        }

        public class DeviceProbe : SiteProbe
        {
            public string[] Device(string userAgent, bool detection)
            {
                var context = new HttpContext(new UserAgentRequest(userAgent));
                // The session is attached first so that the next line can store the request
                // information in it.
                SessionStateUtility.AddHttpSessionStateToContext(context, new HttpSessionStateContainer("s", new SessionStateItemCollection(), new HttpStaticObjectsCollection(), 20, true, HttpCookieMode.UseCookies, SessionStateMode.InProc, false));
                context.Session["EkRequestInformation"] = new EkRequestInformation { IsDeviceDetectionEnabled = detection, SitePath = "/", ApplicationPath = "/WorkArea/" };
                // The provider is called with no context argument, so the request has to be made
                // current.
                HttpContext.Current = context;
                try
                {
                    EkRequestInformation info = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                    // A plain string array is copied back across the domain boundary.
                    return new[] { info.DeviceModel, info.DeviceOs, info.DeviceType };
                }
                finally
                {
                    HttpContext.Current = null;
                }
            }
        }

        private class UserAgentRequest : SimpleWorkerRequest
        {
            private readonly string userAgent;

            public UserAgentRequest(string userAgent) : base("default.aspx", string.Empty, new StringWriter())
            {
                this.userAgent = userAgent;
            }

            public override string GetKnownRequestHeader(int index)
            {
                // Only User-Agent is supplied here; every other header falls back to the base
                // request.
                return index == HeaderUserAgent ? userAgent : base.GetKnownRequestHeader(index);
            }
        }
    }
}
