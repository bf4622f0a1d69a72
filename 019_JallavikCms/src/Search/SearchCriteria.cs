namespace Jallavik.Cms.Search
{
    using System;
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    using Jallavik.Cms.Search.Expressions;

    /// <summary>
    /// Defines properties around the search criteria to be used in a reader
    /// search call.
    /// </summary>
    [KnownType("GetKnownType")]
    [Serializable]
    [DataContract]
    public abstract class SearchCriteria
    {
        /// <summary>
        /// Initializes a new instance of the SearchCriteria class.
        /// </summary>
        public SearchCriteria()
        {
            // Every collection is created empty, so callers can add to OrderBy and
            // ReturnProperties without a null check.
            this.OrderBy = new List<OrderData>();
            this.PagingInfo = new PagingInfo();
            // By default, searches are filtered by the current user's permission. Replace
            // Permission to search as someone else.
            this.Permission = Permission.CreateCurrentUserPermission();
            this.ReturnProperties = new HashSet<PropertyExpression>();
            // Stemming and suggested results are on by default. A caller must set them to false
            // explicitly to turn them off.
            this.EnableStemming = true;

            // Be sure to null out in sub classes.
            this.ExpressionTree = null;
            this.IncludeSuggestedResults = true;
            // Scope starts with the single default scope entry, not as an empty list. Adding to it
            // widens the scope. Replacing it drops the default.
            this.Scope = new List<ScopeExpression>() { ScopeExpression.Default };
            this.Locale = Locale.Default;
            this.Similarity = new SimilaritySearchCriteria();
            this.Refinement = new RefinementCriteria();
        }

        /// <summary>
        /// Gets or sets the permission search filter.
        /// </summary>
        [DataMember]
        public Permission Permission { get; set; }

        /// <summary>
        /// Gets or sets the ordering data.
        /// </summary>
        [DataMember]
        public List<OrderData> OrderBy { get; set; }

        /// <summary>
        /// Gets or sets the defines information about the minimum and maximum
        /// rows to be returned by a search result set.
        /// </summary>
        [DataMember]
        public PagingInfo PagingInfo { get; set; }

        /// <summary>
        /// Gets or sets the property expressions for the index to return. The properties 
        /// which are returned only impact the non-default search operation. The default
        /// operations always return all of the placeholders to maintain optimal performance.
        /// </summary>
        [DataMember]
        public HashSet<PropertyExpression> ReturnProperties { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to enable stemming.
        /// </summary>
        [DataMember]
        public bool EnableStemming { get; set; }

        /// <summary>
        /// Gets or sets the type of content to searched.
        /// </summary>
        [DataMember]
        public List<ScopeExpression> Scope { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to use include suggested results.
        /// </summary>
        /// <remarks>
        /// This property is not valid for narrow.
        /// </remarks>
        [DataMember]
        public bool IncludeSuggestedResults { get; set; }

        /// <summary>
        /// Gets or sets the data around similarity search operation criteria.
        /// </summary>
        [DataMember]
        public SimilaritySearchCriteria Similarity { get; set; }

        /// <summary>
        /// Gets or sets the refinement criteria for refined search operations.
        /// </summary>
        [DataMember]
        public RefinementCriteria Refinement { get; set; }

        /// <summary>
        /// Gets or sets the root expression node of the query expression.
        /// All SearchCriteria types support expression tree based queries.
        /// </summary>
        /// <remarks>
        /// If this member is null, the Query property will be used to retrieve
        /// the root node and the query expression will have a structure equivalent
        /// to the text query that Keyword mode uses. (It's an implicit OR list
        /// of keywords).
        /// </remarks>
        [DataMember]
        public Expression ExpressionTree { get; set; }

        /// <summary>
        /// Gets or sets the locale used for the search operation.
        /// </summary>
        [DataMember]
        public Locale Locale { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether to search for external content.
        /// </summary>
        [DataMember]
        public bool IncludeExternalContent { get; set; }
        
        /// <summary>
        /// Gets the collection of known types.
        /// </summary>
        /// <returns>Returns a collection of types.</returns>
        /// <remarks>Note that this method provides stricter type checking for serialization.
        /// DO NOT remove any items from this list without a very good reason, as it will cause
        /// some WCF consumers to throw exceptions for seemingly no reason.</remarks>
        private static Type[] GetKnownType()
        {
            // This method is named in the KnownType attribute above, so the data contract
            // serializer calls it to learn which concrete types may appear in a serialized
            // SearchCriteria. It must stay static, take no parameters, and return the types.
            var knownTypes = new List<Type>
            {
                typeof(ValueExpression<string>),
                typeof(ValueExpression<bool>),
                typeof(ValueExpression<double>),
                typeof(ValueExpression<DateTime>),
                typeof(ValueExpression<long>),
                typeof(AndExpression),
                typeof(BinaryExpression),
                typeof(BooleanPropertyExpression),
                typeof(BooleanValueExpression),
                typeof(ContainsExpression),
                typeof(DatePropertyExpression),
                typeof(DateValueExpression),
                typeof(DecimalPropertyExpression),
                typeof(DecimalValueExpression),
                typeof(DefaultScopeExpression),
                typeof(EqualsExpression),
                typeof(Expression),
                typeof(GreaterThanExpression),
                typeof(BoostExpression),
                typeof(GreaterThanOrEqualsExpression),
                typeof(IntegerPropertyExpression),
                typeof(IntegerValueExpression),
                typeof(IsNotNullExpression),
                typeof(IsNullExpression),
                typeof(KeywordExpression),
                typeof(LessThanExpression),
                typeof(LessThanOrEqualsExpression),
                typeof(NotEqualsExpression),
                typeof(NotExpression),
                typeof(OrExpression),
                typeof(PropertyExpression),
                typeof(QuotedStringValueExpression),
                typeof(ScopeExpression),
                typeof(StringPropertyExpression),
                typeof(StringValueExpression),
                typeof(KeywordSearchCriteria),
                typeof(AdvancedSearchCriteria),
                typeof(Refinement),
                typeof(RefinementCriteria),
                typeof(IntegerRefinementSpecification),
                typeof(DateRefinementSpecification),
                typeof(DecimalRefinementSpecification),
                typeof(StringRefinementSpecification),
                typeof(BoundedRefinementSpecification<PropertyExpression, DateTime>),
                typeof(BoundedRefinementSpecification<PropertyExpression, double>),
                typeof(BoundedRefinementSpecification<PropertyExpression, long>),
                typeof(RefinementSpecification<IntegerPropertyExpression>),
                typeof(RefinementSpecification<DecimalPropertyExpression>),
                typeof(RefinementSpecification<DatePropertyExpression>),
                typeof(RefinementSpecification<StringPropertyExpression>),
                typeof(RefinementInfo),
                typeof(SimilaritySearchCriteria),
                typeof(DocumentVector),
                typeof(SimilarityQueryType),
                typeof(System.DBNull),
                typeof(StringMultiValuePropertyExpression),
                typeof(DateMultiValuePropertyExpression),
                typeof(DecimalMultiValuePropertyExpression),
                typeof(BooleanMultiValuePropertyExpression),
                typeof(IntegerMultiValuePropertyExpression),
                typeof(PropertyType),
                typeof(PropertyCategory),
            };

            // A new expression, refinement or criteria subclass that can travel inside a criteria
            // object must be added to this list. Otherwise, serializing or deserializing it fails
            // for data contract consumers.
            return knownTypes.ToArray();
        }
    }
}
