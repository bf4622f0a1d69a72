/*
 * Checks the validation rules and small value behaviours of CMS data classes. It covers folder,
 * calendar, to-do list and tier price validation, sale prices chosen from quantity tiers,
 * comparisons across units, WCF contract loading, a payment read from posted form values, language
 * tag parsing and an XML round trip of custom attributes. Each test builds objects directly and
 * asserts on the results they return, without any site or database.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Common;
using Jallavik.Cms.Localization;
using Jallavik.Cms.ToDo;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Xunit;

namespace Jallavik.Cms.Tests
{
    public class DataRulesTests
    {
        [Fact]
        public void FolderNeedsAShortNameFreeOfPathCharactersAndATemplateOfItsOwnWhenNotInheriting()
        {
            var folder = new FolderData { Name = new string('a', 100) };
            // Exactly 100 characters is allowed, and 101 below gives one error, so 100 is the
            // inclusive limit.
            Assert.True(folder.Validate().IsValid);

            folder.Name = string.Empty;
            ValidationResult missing = folder.Validate().Single();
            // An empty name gives exactly one result, identified by this key.
            Assert.Equal("0e476833-607a-470b-8365-2106a4f5c403", missing.Key);

            folder.Name = new string('a', 101);
            Assert.Single(folder.Validate());

            folder.Name = "reports:2024";
            // A name with a colon is rejected, and the message says which characters are not
            // allowed.
            Assert.Contains("can't include", folder.Validate().Single().Message);

            var ownTemplate = new FolderData { Name = "news", IsTemplateInherited = false, TemplateId = 0 };
            // When the template is not inherited, a TemplateId of 0 gives one error. Any set id
            // such as 4 passes.
            Assert.Single(ownTemplate.Validate());
            ownTemplate.TemplateId = 4;
            Assert.True(ownTemplate.Validate().IsValid);
        }

        [Fact]
        public void CalendarNeedsANameAndTheCalendarFolderType()
        {
            var calendar = new Jallavik.Cms.Common.Calendar.WebCalendarData { Name = "Events" };
            Assert.True(calendar.IsValid(new ValidationResults()));

            calendar.Name = null;
            // Blog replaces the folder type, which passed above with only a name set, so both the
            // name rule and the folder type rule now fail.
            calendar.FolderType = (int)EkEnumeration.FolderType.Blog;
            var results = new ValidationResults();
            Assert.False(calendar.IsValid(results));
            // The results are keyed by property name, in the order name first, then folder type.
            Assert.Equal(new[] { "Name", "FolderType" }, results.Select(r => r.Key).ToArray());
        }

        [Fact]
        public void AttributeRulesOfDataClassesGiveTheMessageOfTheAttributeOrOfTheErrorResources()
        {
            var list = new TodoListData { Name = null };
            ValidationResult result = list.Validate().Single();
            Assert.Equal("Name", result.Key);
            // The attribute's own message is used, and it covers both the missing case and the
            // length case.
            Assert.Equal("Name is required and has a maximum length of 200 characters.", result.Message);
            list.Name = "Launch";
            Assert.True(list.Validate().IsValid);
            var collected = new ValidationResults();
            list.Name = new string('n', 201);
            Assert.False(list.IsValid(collected));
            // IsValid adds its failures to the collection passed in. A 201-character name gives
            // exactly one.
            Assert.Equal(1, collected.Count);

            var tier = new TierPriceData(0, -1m);
            var messages = tier.Validate().Select(r => r.Message).ToList();
            // A zero quantity and a negative price each fail, giving two messages in this order.
            Assert.Equal(new[] { "Quantity must be positive.", "Pricing cannot be negative." }, messages);
            // A price of 0 is allowed; only negative prices fail.
            Assert.True(new TierPriceData(1, 0m).Validate().IsValid);
        }

        [Fact]
        public void SalePriceComesFromTheLargestTierNotAboveTheQuantity()
        {
            var usd = new CurrencyPricingData(1, 12m, 10m) { AlphaIsoCode = "USD" };
            // The tiers are added largest first, so the lookup cannot rely on the order they were
            // added.
            usd.TierPrices.Add(new TierPriceData(50, 6m));
            usd.TierPrices.Add(new TierPriceData(10, 8m));
            var pricing = new PricingData(new List<CurrencyPricingData> { usd });

            // 7 is below the smallest tier of 10, so the currency's own 10 applies. From 10 to 49
            // the 10-tier price of 8 applies, and from 50 up the price is 6.
            Assert.Equal(10m, pricing.GetSalePrice(7, "USD"));
            Assert.Equal(8m, pricing.GetSalePrice(10, "USD"));
            Assert.Equal(8m, pricing.GetSalePrice(49, "USD"));
            Assert.Equal(6m, pricing.GetSalePrice(60, "USD"));
            Assert.Equal(0m, pricing.GetSalePrice(0, "USD"));
            // A negative quantity throws a plain Exception. A quantity of 0 gives 0.
            Assert.Throws<Exception>(() => pricing.GetSalePrice(-1, "USD"));
        }

        [Fact]
        public void BoxesAndWeightsInDifferentUnitsCompareTheSameBothWays()
        {
            var inches = new Dimensions(LinearUnit.Inches, 10, 10, 10);
            var centimeters = new Dimensions(LinearUnit.Centimeters, 25.4f, 25.4f, 25.4f);
            // Each pair is checked for consistency in both directions, not for equality. Whichever
            // way A compares with B, B must compare the opposite way with A.
            Assert.Equal(-Math.Sign(inches.CompareTo(centimeters)), Math.Sign(centimeters.CompareTo(inches)));

            var pounds = new Weight(WeightUnit.Pounds, 1);
            var kilograms = new Weight(WeightUnit.Kilograms, 0.45f);
            Assert.Equal(-Math.Sign(pounds.CompareTo(kilograms)), Math.Sign(kilograms.CompareTo(pounds)));
        }

        [Fact]
        public void ServiceContractsWithOverloadsLoad()
        {
            foreach (Type contract in new[] { typeof(Jallavik.Cms.Settings.UrlAliasing.IAliasGenerator), typeof(Jallavik.Cms.Settings.UrlAliasing.Validation.IReplacementCharacterValidator), typeof(Jallavik.Cms.Settings.ISite), typeof(Jallavik.Cms.Analytics.IAnalytics) })
            {
                // GetContract throws when a contract cannot be described, for example with
                // overloads that share one operation name, so reaching the end means every
                // contract loaded.
                System.ServiceModel.Description.ContractDescription.GetContract(contract);
            }
        }

        [Fact]
        public void GoogleCheckoutPaymentKeepsThePostedTokenAsOrderNumber()
        {
            var posted = new System.Collections.Specialized.NameValueCollection { { "param__token", "GC-1234" }, { "param__payerId", "P9" } };
            var payment = (GoogleCheckoutPayment)new GoogleCheckoutPayment().GetPayment(posted);
            // The posted param__token value becomes the order number.
            Assert.Equal("GC-1234", payment.OrderNumber);
        }

        [Fact]
        public void LanguageTagsParseIntoSubtagsAndWriteBack()
        {
            var tag = new LanguageTag("zh-Hant-TW-x-old");
            Assert.Equal("zh", tag.LanguageSubtag);
            Assert.Equal("Hant", tag.ScriptSubtag);
            Assert.Equal("TW", tag.RegionSubtag);
            Assert.Equal("old", tag.PrivateUseSubtag);
            Assert.Equal("zh-Hant-TW-x-old", tag.ToString());

            // A missing language becomes "und" and the region is written in upper case.
            Assert.Equal("und-US", new LanguageTag(null, null, "us", null).ToString());
            // An empty private-use part is left out. The language argument may hold a whole tag,
            // which is split into its subtags, as the next lines show.
            Assert.Equal("sr-Latn", new LanguageTag("sr-Latn", null, null, "").ToString());
            // A language of digits is rejected with ArgumentException.
            Assert.Throws<ArgumentException>(() => new LanguageTag("123"));

            var fromLanguage = new LanguageTag("zh-Hant-TW", null, null, null);
            Assert.Equal("Hant", fromLanguage.ScriptSubtag);
            Assert.Equal("TW", fromLanguage.RegionSubtag);
        }

        [Fact]
        public void CustomAttributeListSurvivesAnXmlRoundTrip()
        {
            var list = new CustomAttributeList();
            list.Add(7, "color", "blue");
            list.Add(9, "size", "XL");

            var copy = (CustomAttributeList)new CustomAttributeList().FromXml(list.ToXml());

            Assert.Equal(2, copy.Count);
            Assert.Equal("blue", copy["color"].Value);
            Assert.Equal(9, copy["size"].Id);
            Assert.True(copy["size"].DoesAtrributeExist);
            // The indexer returns an item for a name that is not in the list, with
            // DoesAtrributeExist set to false.
            Assert.False(copy["weight"].DoesAtrributeExist);
        }
    }
}
