/*
 * Runs the site's content searches and smart-form field searches for the search views and writes
 * what they find into a SearchModel. Basic and advanced searches each turn the model's query
 * fields into one text, and Search builds a content request from it, adds taxonomy and a
 * similarity vector when given, converts it with SearchConverter, runs it through
 * SearchRequests.Run and hands the response to Read. XmlSearch instead builds an index search
 * request whose fields come from Field and Range, then runs it and reads it the same way.
 * GetXmlSearchFieldList builds the typed field objects that XmlSearch later reads back through
 * Field. No state is kept between calls; each call replaces the model's result lists.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Compatibility;
using IndexSearchFieldData = Jallavik.Cms.WebSearch.SearchData.IndexSearchFieldData;
using IndexSearchRequestData = Jallavik.Cms.WebSearch.SearchData.IndexSearchRequestData;
using SearchForType = Jallavik.Cms.WebSearch.SearchData.SearchForType;
using TaxonomyOperator = Jallavik.Cms.WebSearch.SearchData.TaxonomyOperator;
using WebSearchOrderByDirection = Jallavik.Cms.WebSearch.SearchData.WebSearchOrderByDirection;
using XMLDataType = Jallavik.Cms.WebSearch.SearchData.XMLDataType;
using XMLSearchRangeType = Jallavik.Cms.WebSearch.SearchData.XMLSearchRangeType;

namespace Jallavik.Cms.Framework.UI.Services
{
    // The search manager's result, not 012's SearchResultData of Jallavik.Cms.
    using SearchResultData = Jallavik.Cms.Search.SearchResultData;

    /// <summary>
    /// The site search of the search views: a search of the site's content (013's WebSearch, line
    /// 2351: legacy request data through 031's SearchConverter to the site's search manager) whose
    /// results, suggested results, spelling suggestion, paging and facets go into the model. A search
    /// without text (nor advanced query text, nor a "more like this" vector) finds nothing and asks
    /// the search manager nothing, as WebSearch searches only for text.
    /// </summary>
    public class SearchService : ISearchService
    {
        /// <summary>
        /// The range search of a number or date field, by its operator: equals (on), at most
        /// (before), at least (after), between.
        /// </summary>
        private static readonly XMLSearchRangeType[] Ranges = { XMLSearchRangeType.EqualTo, XMLSearchRangeType.LessThan, XMLSearchRangeType.GreaterThan, XMLSearchRangeType.Between };

        public void BasicSearch(SearchModel model)
        {
            // The one-argument overloads search without taxonomy restrictions.
            BasicSearch(model, false);
        }

        public void AdvancedSearch(SearchModel model)
        {
            AdvancedSearch(model, false);
        }

        public void BasicSearch(SearchModel model, bool searchTaxonomy)
        {
            // The plain query text and the advanced query text are joined by SearchRequests.Text
            // into the single text that Search tests for emptiness.
            Search(model, SearchRequests.Text(model.QueryText, model.AdvancedQueryText), searchTaxonomy);
        }

        public void AdvancedSearch(SearchModel model, bool searchTaxonomy)
        {
            // The four word boxes and the advanced query text become one text here, so an advanced
            // search with every box empty finds nothing, as a basic one does.
            Search(model, SearchRequests.AdvancedText(model.WithAllWords, model.WithoutWords, model.WithAnyWord, model.ExactPhrase, model.AdvancedQueryText), searchTaxonomy);
        }

        /// <summary>
        /// A search of the smart forms of the model's XML configuration by its fields' values (the
        /// fields whose operator is unselected, or whose value is empty, are left out), as 013's
        /// index search asks for it.
        /// </summary>
        public void XmlSearch(SearchModel model)
        {
            // The current request supplies the user and content language that the index search
            // runs as.
            var info = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            // The request's CurrentPage is one-based while the model's page index is zero-based:
            // index 0 sends page 1, index 2 sends page 3. A null field list sends no fields. The
            // order is descending unless SearchRequests.Ascending says otherwise.
            var request = new IndexSearchRequestData
            {
                XmlConfigID = model.XmlConfigId,
                SearchText = SearchRequests.Text(model.AdvancedQueryText),
                IndexSearchFieldList = (model.Fields ?? new List<XmlField>()).Select(Field).ToArray(),
                UserId = info.UserId,
                LanguageID = info.ContentLanguage,
                CurrentPage = model.PageInfo.CurrentPageIndex + 1,
                PageSize = model.PageInfo.ResultsPerPage,
                CustomOrderBy = SearchRequests.OrderName(model.OrderBy),
                OrderDirection = SearchRequests.Ascending(model.OrderBy) ? WebSearchOrderByDirection.Ascending : WebSearchOrderByDirection.Descending
            };
            // Unlike Search, this path has no empty-input check, so it always runs the converted
            // request.
            Read(model, SearchRequests.Run(new SearchConverter().Convert(request), model, model.PageInfo));
        }

        /// <summary>
        /// The fields of the XML configuration (its smart form's design in the site database), each
        /// as the field of its type.
        /// </summary>
        public List<XmlField> GetXmlSearchFieldList(long xmlConfigId)
        {
            // One converter serves both the field list and the type lookup of each field.
            var converter = new SearchConverter();
            var fields = new List<XmlField>();
            // A null list of field data gives an empty list, not an exception.
            foreach (XmlFieldData data in converter.GetXmlFieldsData(xmlConfigId) ?? new List<XmlFieldData>())
            {
                XmlField field;
                // The type is looked up per field by its XPath within the configuration; any type
                // other than integer, decimal, date or boolean becomes a text field.
                switch (converter.GetSmartFormPropertyType(data.XPath, xmlConfigId))
                {
                    case SearchConverter.SmartFormTypeInt:
                        field = new IntegerField();
                        break;
                    case SearchConverter.SmartFormTypeDecimal:
                        field = new DecimalField();
                        break;
                    case SearchConverter.SmartFormTypeDate:
                        field = new DateField();
                        break;
                    case SearchConverter.SmartFormTypeBool:
                        field = new BooleanField();
                        break;
                    default:
                        field = new TextField();
                        break;
                }

                // Field later sends Xpath and Label back as the index field's XPath and
                // FriendlyName, so these two must stay as read here.
                field.Name = data.Name;
                field.Label = data.Title;
                field.Xpath = data.XPath;
                fields.Add(field);
            }

            return fields;
        }

        private static void Search(SearchModel model, string text, bool searchTaxonomy)
        {
            // A missing vector reads as an empty string, so the length tests below need no null
            // checks.
            string vector = model.SimilarityVector == null ? "" : model.SimilarityVector.Data;
            // The lists are reset before the empty-input test, so a search that asks nothing
            // leaves empty lists and not the previous search's results.
            model.Results = new List<SiteSearchResultData>();
            model.SuggestedResults = new List<SuggestedResultData>();
            model.SuggestedSpellings = new List<string>();
            // A search runs when it has text, a vector or both; a vector alone runs with empty
            // text.
            if (text.Length == 0 && string.IsNullOrEmpty(vector))
            {
                SearchRequests.Clear(model, model.PageInfo);
                return;
            }

            // SearchRequests.Request takes the paging and order from the model;
            // SearchForType.Content keeps this a content search.
            var request = SearchRequests.Request(text, model.PageInfo, model.OrderBy, SearchForType.Content);
            // Suggested results are requested here because Read copies them into the model.
            request.IncludeSuggestedResults = true;
            if (searchTaxonomy)
            {
                // Categories are sent as one comma-joined string, so categories "a" and "b" become
                // "a,b". Any search type other than Or is sent as and.
                request.Category = string.Join(",", model.TaxonomyCategories);
                request.TaxOperator = model.TaxonomySearchType == TaxonomySearchType.Or ? TaxonomyOperator.or : TaxonomyOperator.and;
            }

            // The similarity vector is set on the converted criteria, not on the request, so it is
            // added only after conversion.
            KeywordSearchCriteria criteria = new SearchConverter().Convert(request);
            if (vector.Length > 0)
            {
                criteria.Similarity = new SimilaritySearchCriteria { IsEnabled = true, SimilarityVector = new DocumentVector(vector) };
            }

            Read(model, SearchRequests.Run(criteria, model, model.PageInfo));
        }

        /// <summary>
        /// Read replaces every result list in the model. A suggested result's Description becomes
        /// its Summary, and a non-empty spelling suggestion becomes a list of exactly one entry.
        /// </summary>
        private static void Read(SearchModel model, SearchResponseData response)
        {
            model.ElapsedTime = response.ElapsedTime;
            model.Results = response.Results.Select(Result).ToList();
            model.SuggestedResults = response.SuggestedResults.Select(suggested => new SuggestedResultData { Title = suggested.Title, Url = suggested.Url, Summary = suggested.Description }).ToList();
            model.SuggestedSpellings = string.IsNullOrEmpty(response.SpellingSuggestion) ? new List<string>() : new List<string> { response.SpellingSuggestion };
        }

        /// <summary>
        /// Each property is read from the result by its search property. The summary prefers the
        /// highlighted summary and falls back to the description only when that is null. LanguageId
        /// and Type are casts of the numbers the result holds.
        /// </summary>
        private static SiteSearchResultData Result(SearchResultData result)
        {
            // A modified value that is already a DateTime is used as is. Otherwise its string form
            // is parsed as a file time, so "0" gives 1 January 1601 converted to local time, and a
            // null or non-numeric value gives default(DateTime).
            object modified = SearchRequests.Value(result, SearchContentProperty.DateModified);
            long fileTime;
            return new SiteSearchResultData
            {
                Id = SearchRequests.NumberOf(result, SearchContentProperty.Id),
                LanguageId = (int)SearchRequests.NumberOf(result, SearchContentProperty.Language),
                Title = SearchRequests.TextOf(result, SearchContentProperty.Title),
                Url = SearchRequests.TextOf(result, SearchContentProperty.QuickLink),
                Summary = SearchRequests.TextOf(result, SearchContentProperty.HighlightedSummary) ?? SearchRequests.TextOf(result, SearchContentProperty.Description),
                Author = SearchRequests.TextOf(result, SearchContentProperty.Author),
                Path = SearchRequests.TextOf(result, SearchContentProperty.Path),
                // Modified dates may come as Windows file times (as 031's converter reads them).
                Date = modified is DateTime ? (DateTime)modified : long.TryParse(Convert.ToString(modified), out fileTime) ? DateTime.FromFileTime(fileTime) : default(DateTime),
                Size = SearchRequests.NumberOf(result, SearchContentProperty.Size),
                Type = (SiteSearchResultType)SearchRequests.NumberOf(result, SearchContentProperty.ContentType),
                Rank = SearchRequests.NumberOf(result, SearchContentProperty.Rank),
                SimilarityVector = result.Similarity == null || result.Similarity.SimilarityVector == null ? SimilarityVector.Empty : new SimilarityVector(result.Similarity.SimilarityVector.Data)
            };
        }

        /// <summary>
        /// The index search's data of a field: its XPath, type, operator and value(s).
        /// </summary>
        private static IndexSearchFieldData Field(XmlField field)
        {
            // Every field sends its XPath and label; a field of none of the types below sends
            // nothing else.
            var data = new IndexSearchFieldData { XPath = field.Xpath, FriendlyName = field.Label };
            if (field is TextField)
            {
                var text = (TextField)field;
                // The converter matches a text value as a prefix; equals is the exact phrase.
                data.SearchType = text.SelectedOperator == TextOperator.Equals ? XMLSearchRangeType.ExactPhrase : XMLSearchRangeType.Contains;
                // An unselected operator or an empty value sends "". Contains wraps the value in
                // wildcards, so "cat" becomes "*cat*". Equals sends "cat" as an exact phrase, and
                // any other selected operator sends "cat" unchanged.
                data.Value = text.SelectedOperator == TextOperator.Unselected || string.IsNullOrEmpty(text.Value) ? "" : text.SelectedOperator == TextOperator.Contains ? "*" + text.Value + "*" : text.Value;
            }
            else if (field is IntegerField)
            {
                var number = (IntegerField)field;
                // The operator enum is cast to int so that Range can index Ranges with it.
                Range(data, XMLDataType.Number, (int)number.SelectedOperator, number.LowValue.ToString(), number.HighValue.ToString());
            }
            else if (field is DecimalField)
            {
                var number = (DecimalField)field;
                Range(data, XMLDataType.Number, (int)number.SelectedOperator, number.LowValue.ToString(), number.HighValue.ToString());
            }
            else if (field is DateField)
            {
                var date = (DateField)field;
                // Dates are written in the invariant culture, so the text sent does not depend on
                // the server's culture.
                Range(data, XMLDataType.Date, (int)date.SelectedOperator, date.LowValue.ToString(CultureInfo.InvariantCulture), date.HighValue.ToString(CultureInfo.InvariantCulture));
            }
            else if (field is BooleanField)
            {
                var flag = (BooleanField)field;
                data.DataType = XMLDataType.Boolean;
                // A selected operator sends bool.ToString, that is "True" or "False"; an
                // unselected one sends "".
                data.Value = flag.SelectedOperator == BooleanOperator.Unselected ? "" : (flag.SelectedOperator == BooleanOperator.True).ToString();
            }
            else if (field is ChoiceField)
            {
                data.DataType = XMLDataType.Selection;
                // No selection sends "".
                data.Value = ((ChoiceField)field).SelectedValue ?? "";
            }

            return data;
        }

        /// <summary>
        /// Operator 0 counts as unselected and sets only the data type. Operators 1 to 4 map to
        /// Ranges in order: 1 equals, 2 less than, 3 greater than, 4 between. The low value is
        /// always sent as Value and the high value as RangeValue, even for a one-sided operator.
        /// The operator must lie from 0 to 4.
        /// </summary>
        private static void Range(IndexSearchFieldData data, XMLDataType type, int selectedOperator, string low, string high)
        {
            data.DataType = type;
            if (selectedOperator > 0)
            {
                data.SearchType = Ranges[selectedOperator - 1];
                data.Value = low;
                data.RangeValue = high;
            }
        }
    }
}
