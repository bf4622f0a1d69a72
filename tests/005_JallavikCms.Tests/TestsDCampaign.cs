using System;
using System.Data;
using Jallavik.Cms.BusinessObjects.CampaignManagement;
using Jallavik.Cms.CampaignManagement;
using Jallavik.Cms.Common;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    public class TestsDCampaign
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

        [Fact]
        public void TheRawHtmlLinksTheDestinationWithTheCampaignOnlyForTheFirstVersion()
        {
            var embed = new CTAEmbedManager(TestRequestInfo.Request());
            var cta = ButtonCallToAction();

            string html = embed.GetRawHtml(cta, CTAVersion.ExistingBeahviour, new CustomCampaignData { Source = "mail", Medium = "news letter", CTAUrlReferrer = "http://127.0.0.1/a b" });

            Assert.Contains("href=\"http://127.0.0.1:8080/lp/spring?x=1&amp;calltoaction_id=42&amp;calltoaction_title=Spring+sale&amp;utm_source=mail&amp;utm_medium=news+letter&amp;utm_term=&amp;utm_content=&amp;utm_campaign=&amp;urlreferrer=http%3a%2f%2f127.0.0.1%2fa+b\"", html);
            Assert.Contains("<button title=\"Buy now\">Buy now</button>", html);
            // The names of the first version give the same html; no version set gives none.
            Assert.Equal(html, embed.GetRawHtml(cta, CTAVersion.Latest, new CustomCampaignData { Source = "mail", Medium = "news letter", CTAUrlReferrer = "http://127.0.0.1/a b" }));
            Assert.Equal(string.Empty, embed.GetRawHtml(cta, CTAVersion.NotSet));
            Assert.Equal(string.Empty, embed.GetRawHtml(null, CTAVersion.One));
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
