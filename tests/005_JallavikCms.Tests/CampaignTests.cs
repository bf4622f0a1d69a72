using System;
using System.Data;
using Jallavik.Cms.BusinessObjects.CampaignManagement;
using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    [Collection("ObjectFactory container")]
    public class CampaignTests
    {
        private static CallToActionData ButtonCallToAction()
        {
            return new CallToActionData
            {
                Id = 42,
                Title = "Spring sale",
                Destination = "http://127.0.0.1:8080/lp/spring?x=1",
                ActionTypeData = new ButtonCTAData("Buy now") { ButtonColor = "red" },
            };
        }

        /// <summary>
        /// Renders a call to action's raw html in an application domain of its own: rendering web
        /// controls makes Mono's System.Web take over the domain's configuration, which the other
        /// tests read.
        /// </summary>
        public class RawHtmlRenderer : MarshalByRefObject
        {
            public string Render(string version, bool withCampaign)
            {
                var campaign = withCampaign ? new CustomCampaignData { Source = "mail", Medium = "news letter", CTAUrlReferrer = "http://127.0.0.1/a b" } : null;
                var cta = version == "none" ? null : ButtonCallToAction();
                return new CTAEmbedManager(TestRequestInfo.Request()).GetRawHtml(cta, version == "none" ? CTAVersion.One : (CTAVersion)Enum.Parse(typeof(CTAVersion), version), campaign);
            }
        }

        [Fact]
        public void TheRawHtmlLinksTheDestinationWithTheCampaignOnlyForTheFirstVersion()
        {
            AppDomain domain = AppDomain.CreateDomain("CampaignTests", null, AppDomain.CurrentDomain.SetupInformation);
            try
            {
                var renderer = (RawHtmlRenderer)domain.CreateInstanceAndUnwrap(typeof(RawHtmlRenderer).Assembly.FullName, typeof(RawHtmlRenderer).FullName);

                string html = renderer.Render("ExistingBeahviour", true);

                Assert.Contains("href=\"http://127.0.0.1:8080/lp/spring?x=1&amp;calltoaction_id=42&amp;calltoaction_title=Spring+sale&amp;utm_source=mail&amp;utm_medium=news+letter&amp;utm_term=&amp;utm_content=&amp;utm_campaign=&amp;urlreferrer=http%3a%2f%2f127.0.0.1%2fa+b\"", html);
                Assert.Contains("<button title=\"Buy now\">Buy now</button>", html);
                // Every name of the first version, and no version set, give the same html; another
                // version, or no call to action, gives none.
                Assert.Equal(html, renderer.Render("Latest", true));
                Assert.Equal(html, renderer.Render("NotSet", true));
                Assert.Equal(string.Empty, renderer.Render("2", true));
                Assert.Equal(string.Empty, renderer.Render("none", false));
            }
            finally
            {
                AppDomain.Unload(domain);
            }
        }

        [Fact]
        public void ACallToActionStoredInItsContentHtmlIsReadBackWithItsActionType()
        {
            var cta = new CallToActionData
            {
                Id = 7,
                Title = "Download",
                LandingPageId = 3,
                Notes = "q2",
                IsOpenNewWindow = true,
                ActionTypeData = new ImageCTAData("See it") { ImageId = 12, ImagePath = "/uploads/a.png" },
            };
            // As the call to action manager stores it: the content's Html is the call to action as XML.
            cta.Html = string.Empty;
            string html = Utility.XmlSerialize(cta);

            var table = new DataTable();
            table.Columns.Add("landing_page_id", typeof(long));
            table.Rows.Add(9L);
            using (var reader = table.CreateDataReader())
            {
                reader.Read();
                var read = new CallToActionDal(TestRequestInfo.Request()).MapSqlReaderDataToCtaData(new CallToActionData { Id = 7, Html = html }, reader);

                var image = Assert.IsType<ImageCTAData>(read.ActionTypeData);
                Assert.Equal(12, image.ImageId);
                Assert.Equal("See it", image.Text);
                Assert.Equal(CallToActionType.Image, image.CallToActionType);
                Assert.Equal("q2", read.Notes);
                Assert.True(read.IsOpenNewWindow);
                // A column of the list view wins over the stored XML.
                Assert.Equal(9, read.LandingPageId);
            }

            // Html that is no XML leaves the call to action as the view gave it.
            var plain = new CallToActionDal(TestRequestInfo.Request()).MapSqlReaderDataToCtaData(new CallToActionData { Html = "legacy text" }, new DataTable().CreateDataReader());
            Assert.Null(plain.ActionTypeData);
        }
    }
}
