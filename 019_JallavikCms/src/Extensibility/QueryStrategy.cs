using Jallavik.Cms.Search;

namespace Jallavik.Cms.Extensibility
{
    /// <summary>
    /// Override methods in this class to implement search Query strategy
    /// </summary>
    /// <remarks>Only one QueryStrategy is allowed to be active at a time.</remarks>
    public abstract class QueryStrategy : StrategyBase
    {
        /// <summary>
        /// Every hook is an empty virtual method, so an override that leaves the criteria alone
        /// lets the query run as built.
        /// </summary>
        public QueryStrategy()
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality during a Keyword query.
        /// </summary>
        /// <example>
        /// The following example demonstrates how create a custom KeywordQuery strategy
        /// class that can be used to modify the search query. The 'KeywordSearchCriteria' can be used to refine
        /// the search.
        /// <para/>
        /// <code>
        /// public class CustomKeywordQueryStrategy : QueryStrategy
        /// {
        ///     public override void OnBeforeKeywordQuery(KeywordSearchCriteria criteria, CmsEventArgs eventArgs)
        ///     {
        ///         // To modify the query that is used, one can set "cancel" to 'true' and call the
        ///         // QueryStrategyMethods.ExecuteKeywordQuery() method.
        ///         criteria.SearchText = "Custom Query Text";
        ///         criteria.AddOrderBy(new StringPropertyExpression(SearchContentProperty.InformationTitle), OrderDirection.Ascending);
        ///         eventArgs.Cancel = true;
        ///         QueryStrategyMethods.ExecuteKeywordQuery(criteria, eventArgs);
        ///     }
        /// }
        /// </code>
        /// <para/>
        /// To enable the use of the custom KeywordQuery strategy,
        /// modify the relevant section (see below)
        /// of the cms400.config file: <para />
        /// <code>
        /// &lt;objects&gt;
        ///     &lt;!-- Loads the default Jallavik Query Strategy, which can be disabled --&gt;
        ///     &lt;type name="DefaultQueryStrategy" storedAssembly="Jallavik.Cms.Framework" storedType="Jallavik.Cms.DefaultQueryStrategy">
        ///        &lt;constructor type="Jallavik.Cms.SearchQuery"&gt;
        ///            &lt;param index="0" type="Jallavik.Cms.SearchQuery"&gt;
        ///                &lt;dependency /&gt;
        ///            &lt;/param&gt;
        ///        &lt;/constructor&gt;
        ///     &lt;/type&gt;
        ///     &lt;type type="Jallavik.Cms.Extensibility.QueryStrategy" name="CustomKeywordQueryStrategy" storedAssembly="MyStrategies" storedType="MyStrategies.CustomKeywordQueryStrategy" />
        /// &lt;/objects&gt;
        /// </code>
        /// </example>
        ///
        /// <param name="criteria">Information about the query being executed</param>
        /// <param name="eventArgs">Information about the query being executed</param>
        public virtual void OnBeforeKeywordQuery(KeywordSearchCriteria criteria, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after a Keyword query.
        /// </summary>
        /// <param name="criteria">Information about the keyword search criteria used to query</param>
        /// <param name="response">Information returned by the query</param>
        /// <param name="eventArgs">Information about the query that was executed</param>
        public virtual void OnAfterKeywordQuery(KeywordSearchCriteria criteria,
                                                SearchResponseData response, 
                                                CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality before a Advanced query.
        /// </summary>
        /// <example>
        /// The following example demonstrates how create a custom AdvancedQuery strategy
        /// class to overwrite 'index' type searches.
        /// Another advantage of using Query Strategies is developers are able to add to
        /// the criteria. These added criteria could be added to the criteria's 'WhereClause'
        /// or to it's 'AdditionalCriteria' collection. The 'AdditionalCriteria' collection
        /// allows the developer to pass 'IndexName' as an additional criteria, winch is part of
        /// the AdditionalCriteria collection.
        /// <para/>
        /// <code>
        /// public class CustomAdvancedQueryStrategy : QueryStrategy
        /// {
        ///     public override void OnBeforeAdvancedQuery(AdvancedSearchCriteria criteria, CmsEventArgs eventArgs)
        ///     {
        ///         // Adding to the 'AdditionalCriteria':
        ///         criteria.AdditionalCriteria.Add(new IndexName("index_name"));
        ///
        ///         // To modify the query that is used, one can set "cancel" to 'true' and call the
        ///         // QueryStrategyMethods.ExecuteAdvancedQuery() method.
        ///         criteria.OrderBy.Add(new OrderByField(SearchContentProperty.Title, OrderDirection.Ascending));
        ///
        ///         eventArgs.Cancel = true;
        ///         QueryStrategyMethods.ExecuteAdvancedQuery(criteria, eventArgs);
        ///     }
        /// }
        /// </code>
        /// <para/>
        /// To enable the use of the custom AdvancedQuery strategy,
        /// modify the relevant section (see below)
        /// of the cms400.config file: <para />
        /// <code>
        /// &lt;objects&gt;
        ///     &lt;!-- Loads the default Jallavik Query Strategy, which can be disabled --&gt;
        ///     &lt;type name="DefaultQueryStrategy" storedAssembly="Jallavik.Cms.Framework" storedType="Jallavik.Cms.DefaultQueryStrategy">
        ///        &lt;constructor type="Jallavik.Cms.SearchQuery"&gt;
        ///            &lt;param index="0" type="Jallavik.Cms.SearchQuery"&gt;
        ///                &lt;dependency /&gt;
        ///            &lt;/param&gt;
        ///        &lt;/constructor&gt;
        ///     &lt;/type&gt;
        ///     &lt;type type="Jallavik.Cms.Extensibility.QueryStrategy" name="CustomAdvancedQueryStrategy" storedAssembly="MyStrategies" storedType="MyStrategies.CustomAdvancedQueryStrategy" />
        /// &lt;/objects&gt;
        /// </code>
        /// </example>
        /// <param name="criteria">Information about the advanced search query</param>
        /// <param name="eventArgs">Information about the advanced search query</param>
        public virtual void OnBeforeAdvancedQuery(AdvancedSearchCriteria criteria, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Override this method to implement additional functionality after a Advanced query.
        /// </summary>
        /// <param name="criteria">Information about the advanced search query</param>
        /// <param name="response">Information about the search results</param>
        /// <param name="eventArgs">Information about the query that was executed</param>
        public virtual void OnAfterAdvancedQuery(AdvancedSearchCriteria criteria,
                                                 SearchResponseData response, 
                                                 CmsEventArgs eventArgs)
        {
        }
    }
}
