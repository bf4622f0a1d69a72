/*
 * Tests URL-alias path preparation, a regex alias update written to a loopback SQL server, the
 * cleanup of a highlighted search summary, and the token list offered for a group message type.
 * Each test builds its input directly and checks one result.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.Rules;
using Jallavik.Cms.Settings.UrlAliasing.Dal;
using Xunit;

namespace Jallavik.Cms.BusinessObjects.Tests
{
    using SearchResultData = Jallavik.Cms.Search.SearchResultData;
    using Utilities = Jallavik.Cms.Settings.UrlAliasing.Utilities;

    /// <summary>The URL aliases, search summaries and message tokens of 005 on plain input.</summary>
    public class AliasesSummariesAndTokensTests
    {
        [Fact]
        public void ASiteAtTheRootKeepsTheFoldersOfTheRequestedPath()
        {
            // The site's path is cut from the front and the rest lowercased. With "/site/",
            // "/site/News/12" becomes "news/12", the same as a root site gives for "/News/12".
            Assert.Equal("news/12", Utilities.PrepareUrl(new Uri("http://127.0.0.1/News/12"), "/"));
            Assert.Equal("news/12", Utilities.PrepareUrl(new Uri("http://127.0.0.1/site/News/12"), "/site/"));
        }

        [Fact]
        public void AnUpdatedRegExAliasKeepsItsExpressionInAnyScript()
        {
            var database = new LoopbackSqlServer();
            // The test reads the columns that Update wrote for RegExId 4 from this row.
            Dictionary<string, object> row = database.Row("UrlAliasRegEx_tbl", "RegExId", 4L);
            EkRequestInformation request = TestRequestInfo.Request();
            // Pointing the request at the loopback server sends the update there.
            request.ConnectionString = database.ConnectionString;
            // The expression holds non-Latin text, a regex backslash and a "$1" reference, and all
            // of them must reach the row unchanged.
            var data = new UrlAliasRegExData("Новости", 1, @"новости/(\d+)", "news.aspx?id=$1") { RegExId = 4, TransformedUrl = "news.aspx?id=12", IsEnabled = true };

            // Update is expected to report one affected row.
            Assert.Equal(1, new UrlAliasRegExDal(request).Update(data));

            Assert.Equal(@"новости/(\d+)", row["Expression"]);
            Assert.Equal("news.aspx?id=$1", row["ExpressionMap"]);
        }

        [Fact]
        public void ASearchSummaryLosesTheEscapedTagsItWasCutInside()
        {
            var rule = new HighlightedSummaryRule(TestRequestInfo.Request());
            // The summary was cut in the middle of escaped markup: it starts after an escaped
            // "&gt;" and ends inside an escaped "&lt;td".
            var result = new SearchResultData(new Jallavik.Cms.Search.Solr.SolrSearchResultBuilder(), new Dictionary<string, object>
            {
                { SearchContentProperty.ContentType.Name, 1L },
                { SearchContentProperty.Title.Name, "Annual report" },
                { SearchContentProperty.HighlightedSummary.Name, "table class=\"x\"&gt;the <c0>annual</c0> report&lt;td cla" }
            });

            rule.Process(result);

            // Both escaped fragments are dropped, and the <c0> highlight marks become <strong>.
            Assert.Equal("the <strong>annual</strong> report", result[SearchContentProperty.HighlightedSummary]);
        }

        [Fact]
        public void AGroupMessageOffersTheGroupsTokens()
        {
            // The group-ready message type offers the group's tokens as well as the subject
            // user's.
            var tokens = new CmsMessageType().GetTokenList((long)EkEnumeration.EmailMessageTypes.CheckedInGroupsReady);

            Assert.Contains("@CommunityGroup.Name@", tokens);
            Assert.Contains("@SubjectUser.DisplayName@", tokens);
        }
    }
}
