using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using Jallavik.Cms.Framework.UI.Search.Models;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using ProviderSearchData = Jallavik.Cms.WebSearch.SearchData.ProviderSearchData;
using SearchForType = Jallavik.Cms.WebSearch.SearchData.SearchForType;
using SearchRefinement = Jallavik.Cms.Search.Refinement;

namespace Jallavik.Cms.Framework.UI.Services
{
    // The search manager's result, not 012's SearchResultData of Jallavik.Cms.
    using SearchResultData = Jallavik.Cms.Search.SearchResultData;

    /// <summary>
    /// What the search services share. A view's search is asked for as 013's search controls ask
    /// (WebSearch, ProductSearch): legacy request data of the request's user and content language,
    /// the model's page and order, which 031's SearchConverter turns into the search manager's
    /// criteria. The model's refiners and selected facets are added to those, the search runs through
    /// the site's search manager (ObjectFactory.GetSearchManager) and its paging, facets and values
    /// are read back in the model's terms.
    /// </summary>
    internal static class SearchRequests
    {
        public static ProviderSearchData Request(string text, PageInfo page, SortableProperty orderBy, SearchForType type)
        {
            var info = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            return new ProviderSearchData
            {
                SearchText = text,
                SearchObjectType = type,
                UserId = info.UserId,
                LanguageId = info.ContentLanguage,
                CurrentPage = page.CurrentPageIndex + 1,
                PageSize = page.ResultsPerPage,
                // A rank order is the converter's default (rank, descending).
                CustomOrderBy = OrderName(orderBy),
                OrderDirection = Ascending(orderBy) ? "ASC" : "DESC"
            };
        }

        public static string OrderName(SortableProperty orderBy)
        {
            return orderBy == null || orderBy is RankSortableProperty ? "" : orderBy.Name;
        }

        public static bool Ascending(SortableProperty orderBy)
        {
            return orderBy != null && orderBy.Direction == SortDirection.Ascending;
        }

        /// <summary>
        /// The query text of the parts given (words in the query language of the search manager's
        /// keyword criteria, and the advanced query text), the blank ones left out.
        /// </summary>
        public static string Text(params string[] parts)
        {
            return string.Join(" ", parts.Where(part => !string.IsNullOrWhiteSpace(part)).Select(part => part.Trim()));
        }

        /// <summary>
        /// The query text of an advanced search: all of the words, the exact phrase, any of the words
        /// and none of the without words, then the advanced query text.
        /// </summary>
        public static string AdvancedText(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase, string advancedQuery)
        {
            var any = Words(withAnyWord);
            return Text(
                withAllWords,
                string.IsNullOrWhiteSpace(exactPhrase) ? null : "\"" + exactPhrase.Replace("\"", "").Trim() + "\"",
                any.Length == 0 ? null : "(" + string.Join(" OR ", any) + ")",
                string.Join(" ", Words(withoutWords).Select(word => "-" + word)),
                advancedQuery);
        }

        private static string[] Words(string text)
        {
            return (text ?? "").Split(new[] { ' ', '\t' }, StringSplitOptions.RemoveEmptyEntries);
        }

        /// <summary>
        /// Runs the criteria with a unique-value facet of each of the model's refiners and a filter of
        /// each selected facet; the page's result count and the model's facet groups are the answer's.
        /// </summary>
        public static SearchResponseData Run(KeywordSearchCriteria criteria, IFacetModel model, PageInfo page)
        {
            // Facets first: a facet of a property replaces what the criteria hold for it, a filter
            // joins it.
            foreach (var refiner in model.Refiners)
            {
                criteria.Refinement.Add(Specification(Property(refiner.Name, refiner.Type)));
            }

            foreach (var facet in model.SelectedFacets)
            {
                criteria.Refinement.Add(new SearchRefinement(Property(facet.Name, facet.ValType), facet.RefinementID));
            }

            SearchResponseData response = ObjectFactory.GetSearchManager().Search(criteria);
            page.ResultCount = response.PagingInfo.TotalRecords;
            page.PageCount = page.NumberOfPages;
            model.FacetGroups = model.Refiners.Select(refiner => Group(refiner, response.Facets, model.SelectedFacets)).Where(group => group != null).ToList();
            return response;
        }

        /// <summary>
        /// A search that asks for nothing finds nothing: no page of results and no facets.
        /// </summary>
        public static void Clear(IFacetModel model, PageInfo page)
        {
            page.ResultCount = 0;
            page.PageCount = 0;
            model.FacetGroups = new List<FacetGroup>();
        }

        private static PropertyExpression Property(string name, RefinementType type)
        {
            switch (type)
            {
                case RefinementType.Date:
                    return PropertyExpression.CreateDateProperty(name);
                case RefinementType.Decimal:
                    return PropertyExpression.CreateDecimalProperty(name);
                case RefinementType.Integer:
                    return PropertyExpression.CreateIntegerProperty(name);
                default:
                    return PropertyExpression.CreateStringProperty(name);
            }
        }

        private static RefinementSpecification<PropertyExpression> Specification(PropertyExpression property)
        {
            if (property is DatePropertyExpression)
            {
                return new DateRefinementSpecification((DatePropertyExpression)property);
            }

            if (property is DecimalPropertyExpression)
            {
                return new DecimalRefinementSpecification((DecimalPropertyExpression)property);
            }

            if (property is IntegerPropertyExpression)
            {
                return new IntegerRefinementSpecification((IntegerPropertyExpression)property);
            }

            return new StringRefinementSpecification((StringPropertyExpression)property);
        }

        /// <summary>
        /// The facet group of a refiner: a facet of each value the search found, with its count; the
        /// facet's name is the refiner's property, its refinement the filter that selects the value.
        /// </summary>
        private static FacetGroup Group(Refinement refiner, Facets facets, IList<Facet> selected)
        {
            string name = Property(refiner.Name, refiner.Type).Name;
            if (!facets.HasFacet(name))
            {
                return null;
            }

            var found = facets[name];
            IEnumerable<Facet> items;
            if (found is StringFacet)
            {
                items = ((StringFacet)found).Buckets.Select(bucket => Item(refiner, bucket, bucket.Value, bucket.Value));
            }
            else if (found is IntegerFacet)
            {
                items = ((IntegerFacet)found).Buckets.Select(bucket => Item(refiner, bucket, bucket.Value.LowerBound, bucket.Value.UpperBound));
            }
            else if (found is DecimalFacet)
            {
                items = ((DecimalFacet)found).Buckets.Select(bucket => Item(refiner, bucket, bucket.Value.LowerBound, bucket.Value.UpperBound));
            }
            else
            {
                items = ((DateFacet)found).Buckets.Select(bucket => Item(refiner, bucket, bucket.Value.LowerBound, bucket.Value.UpperBound));
            }

            var group = new FacetGroup { DisplayName = refiner.Name, PropertyName = refiner.Name, Facets = items.ToList() };
            foreach (var facet in group.Facets)
            {
                facet.IsSelected = selected.Any(f => f.RefinementID == facet.RefinementID);
            }

            return group;
        }

        private static Facet Item(Refinement refiner, FacetBucket bucket, object lower, object upper)
        {
            string low = Convert.ToString(lower, CultureInfo.InvariantCulture);
            string high = Convert.ToString(upper, CultureInfo.InvariantCulture);
            return new Facet
            {
                Name = refiner.Name,
                ValType = refiner.Type,
                DisplayName = low == high ? low : low + " - " + high,
                ID = bucket.Refinement.Data,
                RefinementID = bucket.Refinement.Data,
                Count = bucket.Count,
                IsRange = low != high,
                LowerInterval = low,
                UpperInterval = high
            };
        }

        /// <summary>
        /// A result's value of the property, or null where the result has none.
        /// </summary>
        public static object Value(SearchResultData result, PropertyExpression property)
        {
            return result.HasProperty(property.Name) && !result.IsNull(property.Name) ? result[property.Name] : null;
        }

        /// <summary>
        /// A text value; the values of a multi-valued property joined by commas.
        /// </summary>
        public static string TextOf(SearchResultData result, PropertyExpression property)
        {
            object value = Value(result, property);
            if (value is IEnumerable<string> && !(value is string))
            {
                return string.Join(",", (IEnumerable<string>)value);
            }

            return value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        public static long NumberOf(SearchResultData result, PropertyExpression property)
        {
            return Convert.ToInt64(Value(result, property) ?? 0L, CultureInfo.InvariantCulture);
        }

        public static double DecimalOf(SearchResultData result, PropertyExpression property)
        {
            return Convert.ToDouble(Value(result, property) ?? 0d, CultureInfo.InvariantCulture);
        }
    }
}
