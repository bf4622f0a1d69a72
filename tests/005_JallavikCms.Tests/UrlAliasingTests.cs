/*
 * Tests the URL alias business logic with its settings and request information replaced by
 * in-process classes. TestAliasSettings answers every settings read with aliasing on and with
 * regex aliasing following a static flag, and TestRequestInfo gives a request whose connection
 * string points at port 1 on loopback with a one-second timeout. UrlAliasingTests sets that flag
 * before building each regex business object, so its tests share one static value and run in the
 * "Settings" collection with parallelization off. The other tests call the static helpers in
 * Utilities for query strings, alias paths, reserved names, characters and extensions, and check
 * which validator the factory picks for each rule type.
 */
using System;
using System.Collections.Generic;
using System.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Settings.UrlAliasing.Exceptions;
using Jallavik.Cms.Settings.UrlAliasing.Validation;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    using Utilities = Jallavik.Cms.Settings.UrlAliasing.Utilities;

    /// <summary>
    /// The URL alias settings in place of their SQL Server store (App.config registers this class
    /// for IAliasSettingsManager); a test sets whether regular-expression aliasing is on.
    /// </summary>
    public class TestAliasSettings : IAliasSettingsManager
    {
        /// <summary>
        /// Static and read on every Get call, so a test's value holds for every business object
        /// built afterwards until another test changes it.
        /// </summary>
        public static bool RegExAliasingEnabled = true;

        public EkRequestInformation RequestInformation { get; set; }
        /// <summary>
        /// Aliasing itself is always reported on; only the regex switch varies.
        /// </summary>
        public AliasSettings Get() { return new AliasSettings { IsAliasingEnabled = true, IsRegExAliasingEnabled = RegExAliasingEnabled }; }
        /// <summary>
        /// The site id is ignored, so every site sees the same settings.
        /// </summary>
        public AliasSettings Get(long siteID) { return Get(); }
        /// <summary>
        /// Members the tests do not reach throw NotSupportedException, so a code path that starts
        /// calling one fails at once instead of receiving a made-up value.
        /// </summary>
        public string Get(AliasSettingName settingName, long siteID) { throw new NotSupportedException(); }
        public void Update(AliasSettingName settingName, string settingvalue, long siteID) { throw new NotSupportedException(); }
        public AliasSettings Update(AliasSettings settings) { throw new NotSupportedException(); }
        public FileExtension AddFileExtension(FileExtension extension) { throw new NotSupportedException(); }
        public void DeleteExtension(long extensionId) { throw new NotSupportedException(); }
        public FileExtension GetExtension(long extensionId) { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions() { throw new NotSupportedException(); }
        public List<FileExtension> GetAllExtensions(long siteID) { throw new NotSupportedException(); }
        public List<string> GetAllExtensionsOnly() { throw new NotSupportedException(); }
        public List<string> GetAllExtensionsOnly(long siteID) { throw new NotSupportedException(); }
        public void ClearCache(string segmentkey) { throw new NotSupportedException(); }
    }

    /// <summary>The request's information (App.config registers this class for IRequestInfoProvider).</summary>
    public class TestRequestInfo : IRequestInfoProvider
    {
        /// <summary>
        /// A new object on each call, so a test that changes its fields (as UserTests sets UserId)
        /// leaves other tests' requests untouched.
        /// </summary>
        public static EkRequestInformation Request()
        {
            return new EkRequestInformation { SitePath = "/", ConnectionString = "Data Source=127.0.0.1,1;Connect Timeout=1" };
        }

        public EkRequestInformation GetRequestInformation() { return Request(); }
    }

    /// <summary>
    /// The tests write TestAliasSettings.RegExAliasingEnabled, so this collection runs alone and
    /// not beside other collections.
    /// </summary>
    [CollectionDefinition("Settings", DisableParallelization = true)]
    public class SettingsCollection { }

    [Collection("Settings")]
    public class UrlAliasingTests
    {
        /// <summary>
        /// The flag is set first and the business object built afterwards, over a fresh request, so
        /// every settings read that follows sees the chosen value.
        /// </summary>
        private static UrlAliasRegExBL RegExAliases(bool enabled)
        {
            TestAliasSettings.RegExAliasingEnabled = enabled;
            return new UrlAliasRegExBL(TestRequestInfo.Request());
        }

        [Fact]
        public void RegExAliasMapsTheWholePathOfARequestToItsTarget()
        {
            var aliases = RegExAliases(true);

            // "/News/12" matches "news/(\d+)" whatever its case, the query "?x=1" plays no part,
            // and $1 becomes 12, giving "news.aspx?id=12".
            Assert.Equal("news.aspx?id=12", aliases.EvaluateExpression(new Uri("http://127.0.0.1/News/12?x=1"), @"news/(\d+)", "news.aspx?id=$1"));
            // The expression must match the whole path, not a part of it.
            Assert.Equal(string.Empty, aliases.EvaluateExpression(new Uri("http://127.0.0.1/old/news/12"), @"news/(\d+)", "news.aspx?id=$1"));
            // The unbalanced group in "news/(\d+" is not a valid pattern; the failure comes back
            // as a string beginning "Error: " rather than as an exception.
            Assert.StartsWith("Error: ", aliases.EvaluateExpression(new Uri("http://127.0.0.1/news/12"), @"news/(\d+", "news.aspx?id=$1"));
        }

        [Fact]
        public void RegExAliasWritesAreRefusedWithTheirMessages()
        {
            // Each refusal is a DataException with its own message, which shows that the check
            // failed and not the store.
            var empty = new UrlAliasRegExData("News", 0, string.Empty, "news.aspx?id=$1");
            var error = Assert.Throws<DataException>(() => RegExAliases(true).Add(empty));
            Assert.Equal("The regular expression is empty.", error.Message);

            var noMap = new UrlAliasRegExData("News", 0, @"news/(\d+)", string.Empty);
            Assert.Equal("The regular expression map is empty.", Assert.Throws<DataException>(() => RegExAliases(true).Add(noMap)).Message);

            // With regex aliasing off, an add is refused and so is a delete, here of id 5.
            Assert.Equal("Regular Expression(RegEx) Aliasing is disabled",
                Assert.Throws<DataException>(() => RegExAliases(false).Add(new UrlAliasRegExData("News", 0, @"news/(\d+)", "news.aspx?id=$1"))).Message);
            Assert.StartsWith("The requested setting, disabling regular expressions, cannot occur",
                Assert.Throws<DataException>(() => RegExAliases(false).Delete(5)).Message);
        }

        [Fact]
        public void AliasLookupsStayBehindTheUrlAliasingLicence()
        {
            // Set directly, since this test builds a UrlAliasRegExBI and not through RegExAliases.
            TestAliasSettings.RegExAliasingEnabled = true;
            var lookup = new UrlAliasRegExBI(TestRequestInfo.Request());

            // Even with regex aliasing on, the lookup throws LicenseViolationException.
            Assert.Throws<LicenseViolationException>(() => lookup.GetTarget("news/12", "127.0.0.1"));
        }

        [Fact]
        public void QueryStringActionsCombineTheAliasQueryWithTheTargetQuery()
        {
            // Append puts the alias query after the target's own with "&"; on the next line, a
            // target without a query gets it after "?".
            Assert.Equal("page.aspx?id=5&a=1", Utilities.ProcessQueryString("?a=1", "page.aspx?id=5", EkEnumeration.QueryStringActionType.AppendQueryString));
            Assert.Equal("page.aspx?a=1", Utilities.ProcessQueryString("?a=1", "page.aspx", EkEnumeration.QueryStringActionType.AppendQueryString));
            // Replace drops the target's query in favour of the alias's, while Remove keeps the
            // target as it is and drops the alias's query.
            Assert.Equal("page.aspx?a=1", Utilities.ProcessQueryString("?a=1", "page.aspx?id=5", EkEnumeration.QueryStringActionType.ReplaceQueryString));
            Assert.Equal("page.aspx?id=5", Utilities.ProcessQueryString("?a=1", "page.aspx?id=5", EkEnumeration.QueryStringActionType.RemoveQueryString));
            // Merging keeps the alias's value where both name a key.
            Assert.Equal("page.aspx?id=7&lang=en", Utilities.ProcessQueryString("?id=7", "page.aspx?id=5&lang=en", EkEnumeration.QueryStringActionType.MergeQueryString));

            // GetQueryStringType converts in both directions, so a round trip from Merge returns
            // Merge.
            Assert.Equal(EkEnumeration.QueryStringActionType.MergeQueryString, Utilities.GetQueryStringType(Utilities.GetQueryStringType(EkEnumeration.QueryStringActionType.MergeQueryString)));
            // The value 0 converts to Remove.
            Assert.Equal(EkEnumeration.QueryStringActionType.RemoveQueryString, Utilities.GetQueryStringType(0));
        }

        [Fact]
        public void AliasPathsAreTakenBelowTheSitePathAndCheckedForReservedNamesAndCharacters()
        {
            // "/Site/" is matched against the site path "/site/" regardless of case; false drops
            // the query, while true on the next line keeps "?x=1".
            Assert.Equal("about.aspx", Utilities.GetAlias(new Uri("http://127.0.0.1/Site/about.aspx?x=1"), "/site/", false));
            Assert.Equal("about.aspx?x=1", Utilities.GetAlias(new Uri("http://127.0.0.1/about.aspx?x=1"), "/", true));
            // Host, port and site path are joined with the site path's trailing slash removed.
            Assert.Equal("127.0.0.1:8080/app", Utilities.GetHost(new Uri("http://127.0.0.1:8080/app/x.aspx"), "/app/"));
            // A URL ending in a folder gives "/" in place of an extension; on the next line the
            // query after ".aspx" is ignored.
            Assert.Equal("/", Utilities.GetFileExtension(new Uri("http://127.0.0.1/folder/")));
            Assert.Equal(".aspx", Utilities.GetFileExtension(new Uri("http://127.0.0.1/folder/page.aspx?id=1")));

            // "con" is reserved only as a whole segment, so "console" passes.
            Assert.True(Utilities.HasDosReservedWord("docs/con/page"));
            Assert.False(Utilities.HasDosReservedWord("docs/console/page"));
            // ":" counts as invalid while "-" does not.
            Assert.True(Utilities.HasInvalidCharacters("a:b"));
            Assert.False(Utilities.HasInvalidCharacters("news-12"));
            // A comma-separated list of extensions is accepted; a "?" inside one is rejected.
            Assert.True(Utilities.IsValidExtension(".aspx,.htm"));
            Assert.False(Utilities.IsValidExtension(".as?x"));
        }

        [Fact]
        public void FolderAndManualAliasRulesHaveTheirValidators()
        {
            // The factory picks the validator class from the rule type alone.
            Assert.IsType<FolderAliasRuleValidator>(AliasRuleValidatorFactory.Create(EkEnumeration.AliasRuleType.Folder));
            Assert.IsType<ManualAliasRuleValidator>(AliasRuleValidatorFactory.Create(EkEnumeration.AliasRuleType.Manual));
        }
    }
}
