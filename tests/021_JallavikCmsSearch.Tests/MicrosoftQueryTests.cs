/*
 * Checks the query text that the SS2010 and FS2010 request builders write from expressions,
 * scopes, return properties, order, paging and free text. It also checks the suggested results
 * that SS2010QueryResponseBuilder attaches from query terms. The request builders are given
 * TestSearchSettings, so the scope value is the content source cms. The word car is expanded to
 * its synonym set: car, auto and automobile.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Search.FS2010;
using Jallavik.Cms.Search.SS2010;
using Xunit;

namespace Jallavik.Cms.Search.Tests
{
    [Collection("Search")]
    public class MicrosoftQueryTests
    {
        private static readonly StringPropertyExpression Title = PropertyExpression.CreateStringProperty("Title");

        [Fact]
        public void AdvancedSearchIsWrittenAsFullTextSqlWithScopeSynonymsAndOrder()
        {
            var builder = new SS2010FullTextQueryRequestBuilder(new TestSearchSettings());
            // The & operator joins the contains test and the folder equality into one AND
            // expression. WordForms.Synonyms lets the contains test match any word of car's
            // synonym set.
            builder.AddExpression(new ContainsExpression(Title, "car", WordForms.Synonyms) & (PropertyExpression.CreateIntegerProperty("FolderId") == 12L));
            builder.AddScope(new List<ScopeExpression> { ScopeExpression.Default });
            builder.AddReturnProperties(new HashSet<PropertyExpression> { Title });
            builder.AddOrderData(new List<OrderData> { new OrderData(PropertyExpression.CreateDateProperty("Write"), OrderDirection.Descending) });
            builder.AddPagingInfo(new PagingInfo(10, 1));

            var packet = builder.Build(1033);

            Assert.Equal("MSSQLFT", packet.Query.Context.QueryText.Type);
            // Each synonym becomes its own CONTAINS, ORed from the left. The scope is tested as
            // "scope" = 'cms' ahead of the expression, and the descending date order appears as
            // ORDER BY Write DESC.
            Assert.Equal("SELECT Title FROM SCOPE() WHERE (\"scope\" = 'cms' AND (((CONTAINS(\"Title\", '\"car\"') OR CONTAINS(\"Title\", '\"auto\"')) OR CONTAINS(\"Title\", '\"automobile\"')) AND \"FolderId\" = 12)) ORDER BY Write DESC", packet.Query.Context.QueryText.Content);
            // PagingInfo(10, 1) gives a range of ten rows.
            Assert.Equal(10, packet.Query.Range.Count);
        }

        [Fact]
        public void KeywordSearchIsWrittenAsKeywordQueryWithSynonymsFilterAndScope()
        {
            var builder = new SS2010KeywordQueryRequestBuilder(new TestSearchSettings());
            builder.AddQueryText("car rental");
            builder.AddExpression(PropertyExpression.CreateIntegerProperty("FolderId") == 12L);
            builder.AddScope(new List<ScopeExpression> { ScopeExpression.Default });

            var request = builder.Build(1033);

            // In keyword syntax the synonyms form one OR group, joined by AND to the other word,
            // the folder filter and the scope. The double space after the group is part of the
            // expected text.
            Assert.Equal("(car OR auto OR automobile)  AND rental AND \"FolderId\"=12 AND (scope:\"cms\")", request.QueryText);
        }

        /// <summary>
        /// Each case gives ImplicitAnd, the typed text and the expected query. With ImplicitAnd, a
        /// phrase stays quoted, adjacent terms are joined by AND, property names and values are
        /// quoted, and a trailing ~ is split off. Without it, the text passes through unchanged.
        /// </summary>
        [Theory]
        [InlineData(true, "\"annual report\" OR budget -draft", "(\"annual report\" OR (budget AND  -draft ) )")]
        [InlineData(false, "annual report", "annual report")]
        [InlineData(true, "title:report", "\"title\":\"report\"")]
        [InlineData(true, "report~", "report ~")]
        [InlineData(true, "rating<0.5", "\"rating\"<0.5")]
        public void QueryTextIsParsedIntoWordsPhrasesOperatorsAndProperties(bool implicitAnd, string text, string expected)
        {
            var builder = new SS2010KeywordQueryRequestBuilder(new TestSearchSettings()) { ImplicitAnd = implicitAnd };
            builder.AddQueryText(text);
            Assert.Equal(expected, builder.Build(1033).QueryText);
        }

        [Fact]
        public void AScopeWithoutQueryTextIsTheWholeFqlQuery()
        {
            var builder = new FS2010FqlQueryRequestBuilder(new TestSearchSettings());
            builder.AddScope(new List<ScopeExpression> { ScopeExpression.Default });
            // With no text and no expression, the scope alone, written as contentsource:"cms",
            // makes up the whole query.
            Assert.Equal("contentsource:\"cms\"", builder.Build(1033).QueryText);
        }

        [Fact]
        public void ASuggestedResultAnswersWhenEveryWordOfItsPhraseIsATerm()
        {
            var builder = new SS2010QueryResponseBuilder(new TestSuggestedResults());
            // The terms report and annual cover every word of "annual report" in a different
            // order, so only that phrase's result is returned. "car rental" is not matched because
            // rental is missing.
            builder.AddQueryTerms(new List<string> { "report", "annual", "car" });
            builder.AddSuggestedResults();
            Assert.Equal(new[] { "/review.aspx" }, builder.Build().SuggestedResults.ConvertAll(r => r.Url));

            var partial = new SS2010QueryResponseBuilder(new TestSuggestedResults());
            // Neither phrase has all its words among annual and rental, so no suggestion is made.
            partial.AddQueryTerms(new List<string> { "annual", "rental" });
            partial.AddSuggestedResults();
            Assert.Empty(partial.Build().SuggestedResults);
        }
    }
}
