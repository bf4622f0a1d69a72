/*
 * Checks how SearchConverter turns a legacy SearchRequestData into KeywordSearchCriteria. The
 * tests cover query text and how words are joined, paging, permission and ordering, and the
 * expression tree. TreeWriter.Write flattens that tree into prefix text, so each whole tree can be
 * compared as one string.
 */
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;
using Jallavik.Cms.WebSearch.SearchData;
using Xunit;

namespace Jallavik.Cms.WebSearch.Tests
{
    [Collection("ObjectFactory")]
    public class SearchConverterTests
    {
        [Fact]
        public void LegacyRequestBecomesKeywordCriteria()
        {
            var request = new SearchRequestData
            {
                SearchText = "red car",
                SearchType = WebSearchType.or,
                SearchFor = SearchDocumentType.documents,
                LanguageID = 1033,
                Category = "Cars,Trucks",
                TaxOperator = TaxonomyOperator.and,
                OrderBy = WebSearchOrder.Title,
                OrderDirection = WebSearchOrderByDirection.Ascending,
                CurrentPage = 2,
                UserId = 42,
                IncludeSuggestedResults = true,
            };

            // 25 is the provider's page size. The request sets none of its own, so this value is
            // used.
            KeywordSearchCriteria criteria = new SearchConverter(25).Convert(request);

            Assert.Equal("red car", criteria.QueryText);
            // An or search turns ImplicitAnd off.
            Assert.False(criteria.ImplicitAnd);
            Assert.True(criteria.IncludeSuggestedResults);
            // No page size of its own: the provider's.
            Assert.Equal(25, criteria.PagingInfo.RecordsPerPage);
            Assert.Equal(2, criteria.PagingInfo.CurrentPage);
            // The request's UserId becomes a manual permission for that user.
            Assert.Equal(42, Assert.IsType<ManualUserPermission>(criteria.Permission).UserId);
            Assert.Equal(SearchContentProperty.Title.Name, criteria.OrderBy[0].Property.Name);
            Assert.Equal(OrderDirection.Ascending, criteria.OrderBy[0].Direction);
            // Expected tree for "documents": content types 101, 103, 9101, 102 and 9102 are OR'd
            // into a left-leaning chain. TaxOperator.and then ANDs the two category Contains
            // terms, and LanguageID 1033 adds a final equality on the language.
            Assert.Equal(
                "And(And(Or(Or(Or(Or(=(ebicontenttype1,101),=(ebicontenttype1,103)),=(ebicontenttype1,9101)),=(ebicontenttype1,102)),=(ebicontenttype1,9102)),"
                + "And(Contains(ebttaxonomycategory,\"Cars\"),Contains(ebttaxonomycategory,\"Trucks\"))),=(ebicontentlanguage,1033))",
                TreeWriter.Write(criteria.ExpressionTree));
        }

        [Fact]
        public void MetadataAndBindsBeforeOrPrecedenceGroupsAndAndNotNegatesTheNextTerm()
        {
            // An empty text and LanguageID 0 leave only the metadata and the default object
            // restriction in the tree, and LanguageID 0 adds no language term.
            var request = new SearchRequestData { SearchText = "", LanguageID = 0 };
            // The value types pick the property prefix: emi for the ints, emt for the string (a
            // Contains) and emf for the double. Precedence 1 groups z and w together.
            request.MetaDataNameList = new[]
            {
                new MetaData { MetaName = "x", MetaDataValue = 1, Operator = MetaOperator.or },
                new MetaData { MetaName = "y", MetaDataValue = 2, Operator = MetaOperator.and },
                new MetaData { MetaName = "z", MetaDataValue = "three", Operator = MetaOperator.andnot, Precedence = 1 },
                new MetaData { MetaName = "w", MetaDataValue = 4.5, Precedence = 1 },
            };

            KeywordSearchCriteria criteria = new SearchConverter(25).Convert(request);

            // x or (y and (z and not w)), after the restriction of "all" to what is no user or group.
            Assert.Equal(
                "And(And(!=(ebicontenttype1,201),!=(ebicontenttype1,202)),Or(=(emix,1),And(=(emiy,2),And(Contains(emtz,\"three\"),Not(=(emfw,4.5))))))",
                TreeWriter.Write(criteria.ExpressionTree));
        }

        [Fact]
        public void UnpagedRequestsGetTheFailsafeLimitOnPageOneAndWordsAreJoinedByTheSearchType()
        {
            // With paging off, the page size becomes 250 instead of the provider's 25, and page 3
            // is reset to 1.
            var unpaged = new SearchConverter(25).Convert(new SearchRequestData { SearchText = "red car", EnablePaging = false, CurrentPage = 3, SearchType = WebSearchType.andnot });
            Assert.Equal(250, unpaged.PagingInfo.RecordsPerPage);
            Assert.Equal(1, unpaged.PagingInfo.CurrentPage);
            // andnot joins the words with an explicit "AND NOT" and leaves ImplicitAnd on.
            Assert.Equal("red AND NOT car", unpaged.QueryText);
            Assert.True(unpaged.ImplicitAnd);

            // The request's own PageSize of 5 wins over 25, page 0 becomes page 1, and the
            // apostrophe in "o'neil" is dropped.
            var near = new SearchConverter(25).Convert(new SearchRequestData { SearchText = "o'neil car", PageSize = 5, CurrentPage = 0, SearchType = WebSearchType.near });
            Assert.Equal(5, near.PagingInfo.RecordsPerPage);
            Assert.Equal(1, near.PagingInfo.CurrentPage);
            Assert.Equal("oneil NEAR car", near.QueryText);
        }

        [Fact]
        public void TagSearchesMatchTheTagsAndUserSearchesUsersGroupsAndFriends()
        {
            // A tag search moves the text out of QueryText into a Contains on the tags property.
            var tags = new SearchConverter(25).Convert(new SearchRequestData { SearchText = "summer", SearchObjectType = SearchForType.Tags, LanguageID = 0 });
            Assert.Empty(tags.QueryText);
            Assert.Equal("Contains(ebttags,\"summer\")", TreeWriter.Write(tags.ExpressionTree));

            // A user search keeps the text as QueryText and restricts content types to 201 and
            // 202. FriendsOnly adds the "U"-prefixed user id, and the expected tree has no
            // language term despite LanguageID 1033.
            var users = new SearchConverter(25).Convert(new SearchRequestData { SearchText = "ann", SearchObjectType = SearchForType.User, FriendsOnly = true, UserId = 42, LanguageID = 1033 });
            Assert.Equal("ann", users.QueryText);
            Assert.Equal(
                "And(Or(=(ebicontenttype1,201),=(ebicontenttype1,202)),Contains(ebtuserfriends,\"U42\"))",
                TreeWriter.Write(users.ExpressionTree));
        }
    }
}
