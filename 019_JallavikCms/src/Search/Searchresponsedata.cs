using System;
using System.Collections.Generic;
using System.Runtime.Serialization;

namespace Jallavik.Cms.Search
{
    /// <summary>
    /// SearchResponse contains the response from the search engine
    /// containing a result set as well as related metadata such as
    /// paging information, related queries and so forth.
    /// </summary>
    [Serializable]
    [DataContract]
    [KnownType("GetKnownType")]
    public class SearchResponseData
    {
        /// <summary>
        /// Construct a search response using the supplied results.
        /// </summary>
        public SearchResponseData()
        {
            // Lists, paging and facets start non-null, so an empty response still serializes with
            // empty collections instead of nulls.
            Results = new List<SearchResultData>();
            SuggestedResults = new List<SuggestedResultData>();
            Terms = new List<string>();
            PagingInfo = new PagingInfo();
            // RelatedQueries and SpellingSuggestion are left null. Consumers must check them,
            // since they appear only when requested or produced.
            Facets = new Facets();
        }

        /// <summary>
        /// Set of search results returned from the engine.
        /// </summary>
        [DataMember]
        public List<SearchResultData> Results { get; set; }
        
        /// <summary>
        /// Set of suggested results returned the engine.
        /// </summary>
        [DataMember]
        public List<SuggestedResultData> SuggestedResults { get; set; }

        /// <summary>
        /// Paging information such as total pages, total rows and rows
        /// per page is provided in this attribute.
        /// </summary>
        [DataMember]
        public PagingInfo PagingInfo { get; set; }

        /// <summary>
        /// If the query terms contained spelling that was mis-typed
        /// this attribute contains the spell corrected terms that could
        /// provide a more relevant result.
        /// </summary>
        [DataMember]
        public string SpellingSuggestion { get; set; }

        /// <summary>
        /// List of queries deemed as directly related to the current query.
        /// Only returned if enabled on the search query.
        /// </summary>
        [DataMember]
        public List<string> RelatedQueries{ get; set; }

        /// <summary>
        /// Elapsed query time.
        /// </summary>
        [DataMember]
        public TimeSpan ElapsedTime { get; set; }

        /// <summary>
        /// The processed terms of the query
        /// </summary>
        [DataMember]
        public List<string> Terms { get; set; }

        /// <summary>
        /// The facets returned by the openssearch query
        /// </summary>
        [DataMember]
        public Facets Facets { get; set; }

        /// <summary>
        /// This is the list of classes the wcf JSON serializer needs to do internal serialization
        /// </summary>
        /// <returns>List of types</returns>
        private static Type[] GetKnownType()
        {
            // Referenced by the KnownType attribute by name, so renaming this method breaks
            // serialization setup. Every concrete type that can appear behind a base or generic
            // member, such as facet buckets, bounded values, expression subclasses and value
            // lists, must be listed here. An unlisted type fails at serialization time, not at
            // compile time. When adding a facet or expression type, add each generic instantiation
            // used, because UniqueFacetBucket<StringPropertyExpression> does not cover
            // UniqueFacetBucket<IntegerPropertyExpression>.
            return new Type[]
                {
                    typeof(SearchResultData),
                    typeof(PagingInfo),
                    typeof(SuggestedResultData),
                    typeof(SimilarityResponseData),
                    typeof(DocumentVector),
                    typeof(SimilarityQueryType),
                    typeof(DBNull),
                    typeof(FacetBucket),
                    typeof(UniqueFacetBucket<Expressions.StringPropertyExpression>),
                    typeof(UniqueFacetBucket<Expressions.DatePropertyExpression>),
                    typeof(UniqueFacetBucket<Expressions.DecimalPropertyExpression>),
                    typeof(UniqueFacetBucket<Expressions.IntegerPropertyExpression>),
                    typeof(BoundedFacetBucket<Expressions.DecimalPropertyExpression>),
                    typeof(BoundedFacetBucket<Expressions.IntegerPropertyExpression>),
                    typeof(BoundedFacetBucket<Expressions.DatePropertyExpression>),
                    typeof(BoundedValue<long>),
                    typeof(BoundedValue<DateTime>),
                    typeof(BoundedValue<double>),
                    typeof (Facet<Expressions.PropertyExpression>),
                    typeof(Facets),
                    typeof(StringFacet),
                    typeof(IntegerFacet),
                    typeof(DecimalFacet),
                    typeof(DateFacet),
                    typeof (Expressions.StringPropertyExpression),
                    typeof (Expressions.BooleanPropertyExpression),
                    typeof (Expressions.DatePropertyExpression),
                    typeof (Expressions.DecimalPropertyExpression),
                    typeof (Expressions.IntegerPropertyExpression),
                    typeof (Expressions.StringMultiValuePropertyExpression),
                    typeof (Expressions.DateMultiValuePropertyExpression),
                    typeof (Expressions.DecimalMultiValuePropertyExpression),
                    typeof (Expressions.BooleanMultiValuePropertyExpression),
                    typeof (Expressions.IntegerMultiValuePropertyExpression),
                    typeof (List<String>),
                    typeof (List<Boolean>),
                    typeof (List<DateTime>),
                    typeof (List<Double>),
                    typeof (List<Int64>)
                };
        }
    }
}
