using System;
using System.Reflection;
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using Jallavik.Cms.Analytics.Providers.Google.OAuth2;
using Jallavik.Cms.Analytics.Reporting;
using Jallavik.Cms.Common;
using Jallavik.Cms.Interfaces.Analytics.Provider;
using Jallavik.Cms.ThirdParty.Google.OAuth2;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class GoogleRequestTests
    {
        /// <summary>
        /// A Google Analytics v3 report's request, as the site's container hands it out, signs its
        /// service account in at Google, which cannot be reached from here: the report stops there.
        /// </summary>
        [Fact]
        public void AReportRequestStopsAtGooglesUnreachableEndpoint()
        {
            string stop = RegistrationsTests.InSite<GaRequestProbe>().Fetch();

            // The service account's sign-in (Google.Apis.Auth's token request) finds no host.
            Assert.StartsWith(typeof(System.Net.Http.HttpRequestException).FullName + ": ", stop);
            Assert.Contains("ServiceAccountCredential.RequestAccessTokenAsync", stop);
        }

        [Fact]
        public void AReportSortedDescendingAsksGoogleForTheLargestFirst()
        {
            var google = new RequestRecorder();
            var requestor = Requestor(google);
            var criteria = new AnalyticsCriteria { OrderByField = AnalyticsSortableField.Pageviews, OrderByDirection = EkEnumeration.OrderByDirection.Descending };

            requestor.RequestReport(new Dimension[] { "pagePath" }, new Metric[] { "pageviews" }, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31), criteria);
            Assert.Equal("-ga:pageviews", google.Sort);

            criteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;
            requestor.RequestReport(new Dimension[] { "pagePath" }, new Metric[] { "pageviews" }, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31), criteria);
            Assert.Equal("ga:pageviews", google.Sort);
        }

        [Fact]
        public void AGoogleReportOfAllVisitorsAsksForNoSegment()
        {
            var google = new RequestRecorder();
            var requestor = Requestor(google);

            requestor.RequestReport(new Dimension[] { "country" }, new Metric[] { "sessions" }, new DateTime(2024, 3, 1), new DateTime(2024, 3, 31), new AnalyticsCriteria());

            Assert.Equal(string.Empty, google.Segment);
            Assert.Null(requestor.GetSegmentData(null).Id);
        }

        /// <summary>A report requestor with the service account's key (read from the site's folder) and Google's API put in place.</summary>
        private static ReportRequestorOAuth2 Requestor(IGaRequest google)
        {
            var requestor = new ReportRequestorOAuth2 { ProfileId = "12345" };
            typeof(ReportRequestorOAuth2).GetField("_certificate", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(requestor, new X509Certificate2());
            typeof(ReportRequestorOAuth2).GetField("_request", BindingFlags.Instance | BindingFlags.NonPublic).SetValue(requestor, google);
            return requestor;
        }

        /// <summary>Google's API in a report's place: keeps the sort and segment it is asked for and answers nothing.</summary>
        private sealed class RequestRecorder : IGaRequest
        {
            public string Sort;
            public string Segment;

            public GoogleData FetchGaData(GaDataRequest request)
            {
                Sort = request.Sort;
                Segment = request.Segment;
                return null;
            }

            public SegmentsData FetchSegmentData(GaDataRequest request)
            {
                throw new NotSupportedException();
            }
        }
    }

    /// <summary>A report's request through the site's factory, with a service account's key made here.</summary>
    public class GaRequestProbe : SiteFactoryProbe
    {
        public string Fetch()
        {
            using (RSA key = RSA.Create())
            {
                // A service account's key (a PKCS#12 file, as Google hands it out), made with Mono's
                // certificate builder (Mono has no CertificateRequest).
                var builder = new Mono.Security.X509.X509CertificateBuilder(3)
                {
                    SerialNumber = new byte[] { 1 }, IssuerName = "CN=reports", SubjectName = "CN=reports", SubjectPublicKey = key,
                    NotBefore = DateTime.UtcNow.AddDays(-1), NotAfter = DateTime.UtcNow.AddDays(1), Hash = "SHA256"
                };
                var pkcs12 = new Mono.Security.X509.PKCS12 { Password = "notasecret" };
                pkcs12.AddCertificate(new Mono.Security.X509.X509Certificate(builder.Sign(key)));
                pkcs12.AddPkcs8ShroudedKeyBag(key);
                var certificate = new X509Certificate2(pkcs12.GetBytes(), "notasecret", X509KeyStorageFlags.Exportable);
                try
                {
                    ObjectFactory.Get<IGaRequest>().FetchGaData(new GaDataRequest
                    {
                        EmailAddress = "reports@example.iam.gserviceaccount.com", Scope = "https://www.googleapis.com/auth/analytics", Certificate = certificate,
                        ProfileId = "12345", Metrics = "ga:visits", StartDate = new DateTime(2024, 3, 1), EndDate = new DateTime(2024, 3, 31)
                    });
                    return "answered";
                }
                catch (Exception ex)
                {
                    return ex.ToString();
                }
            }
        }
    }
}
