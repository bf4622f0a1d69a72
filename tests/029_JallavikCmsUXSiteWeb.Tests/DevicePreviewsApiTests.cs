using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Web.Http;
using Jallavik.Cms.UX.Site.Web;
using Newtonsoft.Json.Linq;
using Xunit;

namespace Jallavik.Cms.UX.Site.Web.Tests
{
    /// <summary>
    /// The site's Web API configured as Global.Application_Start does it (routes, then the
    /// dependency resolver), served in memory. The routes go into a configuration of their own,
    /// since the global one routes through System.Web, which needs an ASP.NET host.
    /// </summary>
    public class DevicePreviewsApiTests
    {
        [Fact]
        public void TheDeviceListComesFromTheRegisteredService()
        {
            var config = new HttpConfiguration { IncludeErrorDetailPolicy = IncludeErrorDetailPolicy.Always };
            WebApiConfig.Register(config);
            // A second registration, as RegistrationModule makes after Application_Start, is harmless.
            WebApiConfig.Register(config);
            Bootstrapper.Initialize();
            config.DependencyResolver = GlobalConfiguration.Configuration.DependencyResolver;

            using (var server = new HttpServer(config))
            using (var client = new HttpClient(server))
            {
                var response = client.GetAsync("http://localhost/api/ux/site/DevicePreviews").Result;
                var body = response.Content.ReadAsStringAsync().Result;
                Assert.True(response.StatusCode == HttpStatusCode.OK, body);

                var devices = JArray.Parse(body);
                Assert.Equal(6, devices.Count);
                Assert.Equal(new[] { "Lumia 900", "iPhone 4S", "iPad with Retina Display", "BlackBerry Curve 9370", "Rotating Curve 9370", "Generic Smartphones" },
                    devices.Select(d => (string)d["Model"]).ToArray());
                Assert.Equal("358px", (string)devices[0]["ScreenWidth"]);
                Assert.False((bool)devices[3]["HasLandscape"]);
            }
        }
    }
}
