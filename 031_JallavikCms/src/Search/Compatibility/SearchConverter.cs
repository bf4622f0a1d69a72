/*
 * Translates the legacy web search requests (SearchRequestData, ProviderSearchData,
 * IndexSearchRequestData, MapRequestData) into KeywordSearchCriteria or AdvancedSearchCriteria,
 * and turns SearchResponseData back into DataTables. Each Convert overload first fills paging,
 * permission, return properties and sort order. It then builds an expression tree by joining
 * separate restrictions (search text, folder, content type, taxonomy, language, metadata,
 * smart-form fields) through AddPropertyToExpressionTree. Metadata filters pass through a
 * precedence stack and a chain of term visitors, and smart-form field types come from XSLT
 * transforms of configurations read from the database. Conversion writes to fields of the incoming
 * request, so callers see a changed request afterwards.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Globalization;
using System.Linq;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.WebSearch;

namespace Jallavik.Cms.Search.Compatibility
{
    using SearchData = WebSearch.SearchData;
    /// <summary>
    /// This class converts the older SearchRequestData and SearchResponseData objects to newer
    /// Search Criteria and Search Result Data objects.
    /// </summary>
    public class SearchConverter
    {
        #region Members
        /// <summary>
        /// These five type names serve as the return values of GetSmartFormPropertyType and as case
        /// labels in GetIndexSearchSortOrder and GetCustomPropertyExpression. SmartFormTypeBool
        /// ("bool") is also matched as a substring of lowercased CLR type names, so a boxed
        /// Boolean, whose lowercased type name is "boolean", is recognised by the metadata
        /// builders.
        /// </summary>
        public const string SmartFormTypeText = "text";
        public const string SmartFormTypeBool = "bool";
        public const string SmartFormTypeDate = "date";
        public const string SmartFormTypeDecimal = "decimal";
        public const string SmartFormTypeInt = "integer";
        /// <summary>
        /// All the special characters that can't be used in a xml element(reference: http://www.w3.org/TR/xml/#d0e815)
        /// We need to replace all of these characters with something e.g.: C# Code -> C__Code
        /// </summary>
        private static SearchServerSettingsData _settings = null;

        /// <summary>
        /// ReplaceInvalidPropertyCharacters replaces each entry in array order across the whole
        /// string, so "a:b c" with replacement "-" becomes "a-b-c". The underscore is itself
        /// listed, so "x_y" with "-" becomes "x-y". A replacement that contains a character listed
        /// later in the array is rewritten again when that entry is reached.
        /// </summary>
        private string[] InvalidPropertyChars = { " ", ":", ";", ",", "(", ")", "[", "]", "{", "}", "%", "$", "_", "+", "!", "*", "=", "&", "?", "@", "#", "\\", "~", " ", "\"", "'", "<", ">", "|", "`", "^" };
        /// <summary>
        /// ReplaceInvalidSearchCharacters uses this list. Unlike the property list it leaves out
        /// ":", "_", "*", "=", "'", "&lt;" and "&gt;", so a wildcard term such as "data*" keeps its
        /// asterisk.
        /// </summary>
        private string[] InvalidSearchChars = { ";", ",", "(", ")", "[", "]", "{", "}", "%", "$", "+", "!", "&", "?", "@", "#", "\\", "~", " ", "\"", "|", "`", "^" };

        #endregion
        #region constructor

        /// <summary>
        /// Static constructor to prefetch settings.
        /// </summary>
        static SearchConverter()
        {
            // The static constructor runs once, before the type is first used. The settings are
            // fetched through SearchServerSettingsManager and cached in the static field for every
            // instance of the converter.
            var settingsManager = new SearchServerSettingsManager();
            _settings = settingsManager.GetItem();
            // The Empty marker is turned into null so later code only needs a null check before it
            // reads ContentSourceName.
            if (_settings == SearchServerSettingsData.Empty)
            {
                _settings = null;
            }
        }

        /// <summary>
        /// Default Constructor to always have a default value for the PageSize if the look up fails.
        /// </summary>
        /// <param name="defaultPageSize"></param>
        public SearchConverter(int defaultPageSize)
            : this()
        {
            // The parameterless constructor runs first through this(), and it applies the field
            // initializer of 10. This body then overwrites that value, so a converter built with
            // 25 uses 25 whenever paging is enabled and the request gives no positive page size.
            _providerPageSize = defaultPageSize;
        }

        /// <summary>
        /// Fallback page size that GetPagingInfo uses when paging is enabled but the request's
        /// PageSize is zero or negative.
        /// </summary>
        private int _providerPageSize = 10;

        public SearchConverter() { }

        #endregion


        #region Converter
        /// <summary>
        /// Converts search text to an advanced search criteria object.
        /// </summary>
        /// <param name="searchText">The text to search for.</param>
        /// <returns>Advanced search criteria object for the search text.</returns>
        public AdvancedSearchCriteria Convert(string searchText)
        {
            AdvancedSearchCriteria criteria = new AdvancedSearchCriteria();
            // The whole search text becomes one free-text keyword expression. No folder, language
            // or type restriction is added; results come with the content return properties,
            // limited by the current user's permission, and suggested results are requested.
            criteria.ExpressionTree = new Expressions.KeywordExpression(searchText, KeywordMode.FreeText);
            criteria.IncludeSuggestedResults = true;
            criteria.Permission = Permission.CreateCurrentUserPermission();
            criteria.ReturnProperties = GetReturnProperties(SearchData.SearchForType.Content);
            return criteria;
        }
        /// <summary>
        /// Converts SearchRequestData object to KeywordSearchCriteria.
        /// </summary>
        /// <param name="request">SearchRequestData object to be converted.</param>
        /// <returns>Converted KeywordSearchCriteria object.</returns>
        public KeywordSearchCriteria Convert(SearchData.SearchRequestData request)
        {
            // Copies the raw text into the request's _plainSearchText field. The request is
            // written here and again in GetExpressionTree, which rewrites SearchObjectType and
            // SearchFor, so the caller's object is changed by conversion.
            request._plainSearchText = request.SearchText;
            KeywordSearchCriteria criteria = new KeywordSearchCriteria();
            criteria.IncludeSuggestedResults = request.IncludeSuggestedResults;
            // Paging is resolved before the tree is built. GetPagingInfo covers disabled paging, a
            // non-positive page size and page zero.
            criteria.PagingInfo = GetPagingInfo(request.EnablePaging, request.PageSize, request.CurrentPage);
            criteria.Permission = GetPermission(request.UserId);
            // A map request whose type is Content gets the MapSearchPropertyMap return set instead
            // of the content set that GetReturnProperties would give for Content.
            if (request is SearchData.MapRequestData && request.SearchObjectType == SearchData.SearchForType.Content) // when use Map Control "Auto filter" for Map
            {
                criteria.ReturnProperties = GetReturnProperties(SearchData.SearchForType.Map);
            }
            else
            {
                criteria.ReturnProperties = GetReturnProperties(request.SearchObjectType);
            }
            // Sort order and return properties read SearchObjectType before GetExpressionTree
            // runs, so they see the value the caller supplied; for Tags the tree builder then
            // rewrites it to Content. OrderDirection is passed as its enum name, which
            // GetSortOrder compares with "ascending" or "asc".
            criteria.OrderBy = GetSortOrder(request.CustomOrderBy, request.OrderBy, request.OrderDirection.ToString(), request.SearchObjectType);
            // Builds the ANDed restriction tree. As a side effect it sets QueryText and
            // ImplicitAnd on the criteria, except in tag searches.
            Expressions.Expression rootExpression = GetExpressionTree(request, criteria);

            // Integrated search applies only when CustomDirs lists virtual directories and at
            // least one restriction already exists. With a null tree the directories are ignored.
            if (request.CustomDirs.Length > 0 && rootExpression != null)
            {
                // Each comma-separated directory is mapped to a content source name, and
                // directories without a mapping are dropped. If no directory maps, the list is
                // empty, the expression below is null and the tree stays unchanged.
                List<string> customContentSources = GetIntegratedSearchContentSources(request.CustomDirs);
                Expressions.Expression intSearchContentSourceExpression = GetIntegratedSearchExpression(customContentSources);

                if (intSearchContentSourceExpression != null)
                {
                    // The criteria's scopes move into the tree as Scope equality tests, ANDed only
                    // with the original restrictions. criteria.Scope is then cleared, so the
                    // content-source branch ORed in next is not limited by those scopes.
                    Expressions.Expression intScopeExpression = GetIntegratedSearchScopeExpression(criteria.Scope);
                    if (intScopeExpression != null)
                    {
                        rootExpression = rootExpression & intScopeExpression;
                    }
                    criteria.Scope = null;
                    // The final tree is (ContentSource contains s1 | ...) | (restrictions &
                    // scopes). With directories "docs,kb" where only docs maps to a source named
                    // DocSrc, a document matches either by belonging to DocSrc or by meeting the
                    // original restrictions inside the scopes.
                    rootExpression = intSearchContentSourceExpression | rootExpression;
                }
            }
            // When no restriction was built, ExpressionTree is left as KeywordSearchCriteria sets
            // it, and the search relies on QueryText alone.
            if (rootExpression != null)
            {
                criteria.ExpressionTree = rootExpression;
            }
            return criteria;
        }

        /// <summary>
        /// Builds one Scope equality test per scope in the list and ORs them left to right. An
        /// empty list returns null, which the callers read as "no scope restriction".
        /// </summary>
        private static Expressions.Expression GetIntegratedSearchScopeExpression(List<Expressions.ScopeExpression> scopes)
        {
            Expressions.Expression scopeExpression = null;
            foreach (Expressions.ScopeExpression scope in scopes)
            {
                // A scope that carries ScopeExpression.Default's value is replaced by the
                // configured ContentSourceName when settings were loaded. With scopes A and
                // Default and ContentSourceName "Site", the result is Scope = A | Scope = Site.
                string scopeValue = (scope.Value == Expressions.ScopeExpression.Default.Value && _settings != null) ? _settings.ContentSourceName : scope.Value;
                if (scopeExpression == null)
                {
                    scopeExpression = new Expressions.EqualsExpression(Expressions.PropertyExpression.CreateStringProperty("Scope"), scopeValue);
                }
                else
                {
                    scopeExpression |= new Expressions.EqualsExpression(Expressions.PropertyExpression.CreateStringProperty("Scope"), scopeValue);
                }
            }
            return scopeExpression;
        }

        /// <summary>
        /// Converts NetSearchRequestData object to a KeywordSearchCriteria object.
        /// </summary>
        /// <param name="request">NetSearchRequestData object to be converted.</param>
        /// <returns>Converted KeywordSearchCriteria object.</returns>
        public KeywordSearchCriteria Convert(SearchData.ProviderSearchData request)
        {
            // Same as the two-argument overload with no extra advanced expression.
            return Convert(request, null);
        }

        /// <summary>
        /// Converts NetSearchRequestData object and a customized advanced search expression to a KeywordSearchCriteria object.
        /// </summary>
        /// <param name="request">NetSearchRequestData object to be converted.</param>/// 
        /// <param name="advancedPropertyQueries">Advanced Expression.</param>
        /// <returns></returns>
        public KeywordSearchCriteria Convert(SearchData.ProviderSearchData request, Expressions.Expression advancedPropertyQueries)
        {
            // Mirrors Convert(SearchRequestData) with three differences: it takes OrderDirection
            // as given, it uses the ProviderSearchData tree builder (which fixes the word mode to
            // and outside tag searches and adds no metadata or friends filters), and it can AND in
            // an advanced expression built by the caller.
            KeywordSearchCriteria criteria = new KeywordSearchCriteria();
            criteria.IncludeSuggestedResults = request.IncludeSuggestedResults;
            criteria.PagingInfo = GetPagingInfo(request.EnablePaging, request.PageSize, request.CurrentPage);
            criteria.Permission = GetPermission(request.UserId);

            criteria.OrderBy =
                GetSortOrder(
                    request.CustomOrderBy,
                    request.OrderBy,
                    request.OrderDirection,
                    request.SearchObjectType);
            criteria.ReturnProperties = GetReturnProperties(request.SearchObjectType);
            Expressions.Expression rootExpression = GetExpressionTree(request, criteria);

            if (advancedPropertyQueries != null)
            {
                // The advanced expression is ANDed onto the restrictions, or becomes the whole
                // tree when there are none. This happens before the integrated-search wrapping, so
                // the advanced part ends up inside the scoped branch.
                AddPropertyToExpressionTree(ref rootExpression, advancedPropertyQueries, false);
            }

            // Uses the same integrated-search wrapping as Convert(SearchRequestData):
            // content-source OR (restrictions AND scopes), with the criteria scope cleared.
            if (request.CustomDirs.Length > 0 && rootExpression != null)
            {
                List<string> customContentSources = GetIntegratedSearchContentSources(request.CustomDirs);
                Expressions.Expression intSearchContentSourceExpression = GetIntegratedSearchExpression(customContentSources);

                if (intSearchContentSourceExpression != null)
                {
                    Expressions.Expression intScopeExpression = GetIntegratedSearchScopeExpression(criteria.Scope);
                    if (intScopeExpression != null)
                    {
                        rootExpression = rootExpression & intScopeExpression;
                    }
                    criteria.Scope = null;
                    rootExpression = intSearchContentSourceExpression | rootExpression;
                }
            }
            if (rootExpression != null)
            {
                criteria.ExpressionTree = rootExpression;
            }
            return criteria;
        }

        /// <summary>
        /// Converts SearchLibIndexData object to KeywordSearchCriteria object.
        /// </summary>
        /// <param name="request">SearchRequestData object to be converted.</param>
        /// <returns>Converted KeywordSearchCriteria object.</returns>
        public KeywordSearchCriteria Convert(SearchData.IndexSearchRequestData request)
        {
            // Defaults to no taxonomy categories and the or operator, so no taxonomy restriction
            // is added.
            return Convert(request, string.Empty, SearchData.TaxonomyOperator.or);
        }

        /// <summary>
        /// Converts SearchLibIndexData object to KeywordSearchCriteria object.
        /// </summary>
        /// <param name="request">SearchRequestData object to be converted.</param>
        /// <param name="searchCategories">Taxonomy categories to add to query.</param>
        /// <param name="taxOperator">Operator to use during search.</param>
        /// <returns>Converted KeywordSearchCriteria object.</returns>
        public KeywordSearchCriteria Convert(SearchData.IndexSearchRequestData request, string searchCategories, SearchData.TaxonomyOperator taxOperator)
        {
            KeywordSearchCriteria criteria = new KeywordSearchCriteria();
            criteria.PagingInfo = GetPagingInfo(request.EnablePaging, request.PageSize, request.CurrentPage);
            // Index searches always return the full content property set, whatever object type the
            // request carries.
            criteria.ReturnProperties = new HashSet<Expressions.PropertyExpression>(PropertyMappings.ContentSearchPropertyMap.Values);
            // The sort order is built before the XmlConfigID check. A custom smart-form sort path
            // therefore still queries the database for the field type even when no tree is built
            // below.
            criteria.OrderBy = GetIndexSearchSortOrder(request);
            criteria.Permission = GetPermission(request.UserId);
            Expressions.Expression rootExpression = null;
            // Without a positive XmlConfigID no restriction is built and ExpressionTree is set to
            // null. The search text is then not applied either, because only the tree builder
            // calls SetSearchText for index searches.
            if (request.XmlConfigID > 0)
            {
                rootExpression = GetExpressionTree(request, criteria, searchCategories, taxOperator);
            }
            criteria.ExpressionTree = rootExpression;
            return criteria;
        }

        /// <summary>
        /// Splits on commas and drops empty entries, so "a,,b" gives two lookups. Only directories
        /// that resolve to a content source are kept. Duplicate names are kept too, and each adds
        /// its own ContentSource clause later.
        /// </summary>
        private List<string> GetIntegratedSearchContentSources(string virtualDirectories)
        {
            string[] directories = virtualDirectories.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
            List<string> contentSources = new List<string>();
            string contentSource = "";
            foreach (string directory in directories)
            {
                contentSource = GetIntegratedSearchContentSourceName(directory);
                if (contentSource.Length > 0)
                {
                    contentSources.Add(contentSource);
                }
            }
            return contentSources;
        }

        /// <summary>
        /// ORs one ContentSource Contains test per name, left to right. A null or empty list yields
        /// null, which callers read as "no integrated search".
        /// </summary>
        private Expressions.Expression GetIntegratedSearchExpression(List<string> integratedSearchContentSources)
        {
            Expressions.Expression rootExpression = null;
            if (integratedSearchContentSources != null && integratedSearchContentSources.Count > 0)
            {
                foreach (string contentSource in integratedSearchContentSources)
                {
                    if (rootExpression == null)
                    {
                        rootExpression = Expressions.PropertyExpression.CreateStringProperty("ContentSource").Contains(contentSource);
                    }
                    else
                    {
                        rootExpression |= Expressions.PropertyExpression.CreateStringProperty("ContentSource").Contains(contentSource);
                    }
                }
            }
            return rootExpression;
        }

        /// <summary>
        /// Resolves a virtual directory in two steps. First it finds the integrated-search mapping
        /// whose VirtualDirectory matches after trimming and lowercasing. Then it returns the name
        /// of the first content source whose StartAddresses contain that mapping's StartAddress,
        /// compared the same way. Both lists are fetched again on every call, which means once per
        /// directory. Any failure or missing match returns an empty string.
        /// </summary>
        private string GetIntegratedSearchContentSourceName(string virtualDirectory)
        {
            try
            {
                if (virtualDirectory.Length > 0)
                {
                    IIntegratedSearchMapping searchMapping = ObjectFactory.GetIntegratedSearchMapping();
                    List<IntegratedSearchMappingData> customDirectories = searchMapping.Get();
                    if (customDirectories != null && customDirectories.Count > 0)
                    {
                        // The comparison trims and lowercases both sides, so " Docs " matches a
                        // mapping stored as "docs".
                        IntegratedSearchMappingData customDirectory = customDirectories.Find(p => p.VirtualDirectory.ToLower().Trim() == virtualDirectory.ToLower().Trim());
                        if (customDirectory != null && customDirectory.StartAddress.Length > 0)
                        {
                            string customDirectoryStartAddress = customDirectory.StartAddress;
                            ContentSourceManager contentSourceManager = new ContentSourceManager();
                            List<SourceData> sourceCollection = contentSourceManager.Get();
                            if (sourceCollection != null && sourceCollection.Count > 0)
                            {
                                // When several sources list the same start address, the first one
                                // in the manager's order wins.
                                foreach (SourceData source in sourceCollection)
                                {
                                    List<string> startAddresses = source.StartAddresses;
                                    string startAddress = startAddresses.Find(s => s.ToLower().Trim() == customDirectoryStartAddress.ToLower().Trim());
                                    if (startAddress != null && startAddress.Length > 0)
                                    {
                                        return source.Name;
                                    }
                                }
                            }
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                // An exception is logged here and then falls through to the not-found warning
                // below, so a failed lookup writes two warnings.
                Provider.logWarningEvent("Exception retrieving IntegratedSearchMapping for virtual directory- " + virtualDirectory + " " + ex.Message);
            }
            Provider.logWarningEvent("No IntegratedSearchMapping found for virtual directory- " + virtualDirectory);
            return string.Empty;
        }

        /// <summary>
        /// Sets QueryText and ImplicitAnd from the request's SearchType. It then ANDs, in this
        /// order, the XmlConfigId restriction, folder, taxonomy, language and smart-form field
        /// restrictions. Unlike the web builders it has no content-type, metadata or tag handling.
        /// </summary>
        private Expressions.Expression GetExpressionTree(SearchData.IndexSearchRequestData request, KeywordSearchCriteria criteria, string searchCategories, SearchData.TaxonomyOperator taxOperator)
        {
            Expressions.Expression expressionTree = null;
            // Set the searchText and ImplicitAnd on the KeywordCriteria
            SetSearchText(request.SearchText, criteria, request.SearchType);
            Expressions.Expression xmlConfigIdRestriction = null;
            xmlConfigIdRestriction = GetXmlConfigIdRestriction(request);
            if (xmlConfigIdRestriction == null)
            {
                return null;
            }
            Expressions.Expression folderRestriction = null;
            // Add the folder restriction, if any
            if (request.FolderID > 0 || (request.FolderID == 0 && !request.Recursive))
            {
                // FolderID 0 with Recursive set adds no folder filter, so every folder is
                // searched. FolderID 0 without Recursive restricts to items directly in folder 0,
                // and a negative id adds nothing. Only a single folder is supported here, so an
                // empty multiple-folder string is passed.
                folderRestriction = GetFolderRestriction(request.FolderID, string.Empty, request.Recursive);
            }
            Expressions.Expression langRestriction = null;
            if (request.LanguageID > 0)
            {
                langRestriction = GetLanguageRestriction(request.LanguageID);
            }
            Expressions.Expression taxRestriction = null;
            if (!string.IsNullOrEmpty(searchCategories))
            {
                taxRestriction = GetTaxonomyRestriction(searchCategories, taxOperator);
            }
            Expressions.Expression indexSearchProperties = null;
            // Field-level smart-form filters. They are joined among themselves by the request's
            // IndexSearchOperator, and the group is then ANDed with the other restrictions.
            indexSearchProperties = GetIndexSearchProperties(request);
            if (xmlConfigIdRestriction != null)
            {
                // Each piece is joined with AND (OrOperator false), and the first non-null piece
                // becomes the root. For example, config 7, folder 12 and language 2 give
                // XmlConfigId=7 & FolderId=12 & Language=2.
                AddPropertyToExpressionTree(ref expressionTree, xmlConfigIdRestriction, false);
            }
            if (folderRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, folderRestriction, false);
            }
            if (taxRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, taxRestriction, false);
            }
            if (langRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, langRestriction, false);
            }
            if (indexSearchProperties != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, indexSearchProperties, false);
            }
            return expressionTree;
        }

        /// <summary>
        /// Converts MapRequestData to KeywordSearchCriteria.
        /// </summary>
        /// <param name="request">MapRequestData request to convert.</param>
        /// <returns>Converted KeywordSearchCriteria.</returns>
        public KeywordSearchCriteria Convert(SearchData.MapRequestData request)
        {
            // Map requests get only paging, permission, return properties for their object type
            // and a sort order. No expression tree or query text is set here.
            KeywordSearchCriteria criteria = new KeywordSearchCriteria();
            criteria.IncludeSuggestedResults = request.IncludeSuggestedResults;
            criteria.PagingInfo = GetPagingInfo(request.EnablePaging, request.PageSize, request.CurrentPage);
            criteria.Permission = GetPermission(request.UserId);
            criteria.ReturnProperties = GetReturnProperties(request.SearchObjectType);
            if (string.IsNullOrEmpty(request.CustomOrderBy))
            {
                // Without a custom order, the enum field is mapped through
                // PropertyMappings.OrderMap with the request direction. A custom order goes to the
                // string overload of GetOrderData.
                criteria.OrderBy = GetOrderData(request.OrderBy, request.OrderDirection);
            }
            else
            {
                criteria.OrderBy = GetOrderData(request.CustomOrderBy, request.OrderDirection);
            }

            return criteria;
        }

        #endregion

        #region Paging

        /// <summary>
        /// Creates a PagingInfo object with given PageSize and CurrentPage
        /// </summary>
        /// <param name="pageSize">Number of items per page.</param>
        /// <param name="currentPage">Current page location.</param>
        /// <returns>PagingInfo object with paging controls.</returns>
        private PagingInfo GetPagingInfo(bool enablePaging, int pageSize, int currentPage)
        {
            // Chooses the page size first, then the page number. Disabled paging gives one page of
            // up to 250 rows and forces page 1. Enabled paging uses the request's size when it is
            // positive and _providerPageSize otherwise. For example, enabled with size 0 and page
            // 0 on a default converter gives size 10, page 1; enabled with size 20 and page 3
            // gives size 20, page 3.
            PagingInfo pagingInfo = null;

            if (!enablePaging)
            {
                pagingInfo = new PagingInfo(250); //using 250 is a failsafe max number of records to return for paging
            }
            else if (pageSize > 0)
            {
                pagingInfo = new PagingInfo(pageSize);
            }
            else
            {
                pagingInfo = new PagingInfo(_providerPageSize);
            }

            // Page 0 is treated as the first page. A negative page is passed through unchanged
            // when paging is enabled.
            if (currentPage == 0)
            {
                currentPage = 1;
            }
            if (!enablePaging)
            {
                pagingInfo.CurrentPage = 1;
            }
            else
            {
                pagingInfo.CurrentPage = currentPage;
            }
            return pagingInfo;
        }

        /// <summary>
        /// GetPermission - Gets permission for ecms user, current user or no user
        /// </summary>
        /// <param name="userId">userid, if any</param>
        /// <returns></returns>
        private Permission GetPermission(long userId)
        {
            Permission permission;
            // Only a positive id selects a specific user. Zero or a negative id falls back to the
            // current user's permissions.
            if (userId > 0)
            {
                permission = Permission.CreateManualUserPermission(userId);
            }
            else
            {
                permission = Permission.CreateCurrentUserPermission();
            }
            return permission;
        }
        #endregion

        #region Ordering
        /// <summary>
        /// Creates a OrderData object with the order data specified for field.
        /// </summary>
        /// <param name="field">Search result field to order on.</param>
        /// <param name="direction">Ascending or Descending order.</param>
        /// <returns>OrderData object with ordering requirements.</returns>
        private List<OrderData> GetOrderData(SearchData.WebSearchOrder field, SearchData.WebSearchOrderByDirection direction)
        {
            OrderDirection orderDirection;
            // Any direction other than the two named values sorts descending.
            switch (direction)
            {
                case SearchData.WebSearchOrderByDirection.Ascending:
                    orderDirection = OrderDirection.Ascending;
                    break;
                case SearchData.WebSearchOrderByDirection.Descending:
                    orderDirection = OrderDirection.Descending;
                    break;
                default:
                    orderDirection = OrderDirection.Descending;
                    break;
            }
            // Returns a single-entry list. The field must have an entry in OrderMap for the lookup
            // to succeed.
            OrderData order = new OrderData(PropertyMappings.OrderMap[field], orderDirection);
            List<OrderData> orderData = new List<OrderData>(new OrderData[] { order });

            return orderData;
        }
        /// <summary>
        /// Creates a OrderData object with the order data specified for field.
        /// </summary>
        /// <param name="customOrder">Search result field to order on.</param>
        /// <param name="direction">Ascending or Descending order.</param>
        /// <returns>OrderData object with ordering requirements.</returns>
        private List<OrderData> GetOrderData(string customOrder, SearchData.WebSearchOrderByDirection direction)
        {
            return null;
        }
        #endregion

        #region return properties for search
        /// <summary>
        /// SearchForType contains all that is needed to filter properties.
        /// This has been made generic so that the values of Jallavik.Cms.API.Search.SearchData  
        /// introduce the SearchForType does not break when the SearchManager is 
        /// later upgraded. Currently those values are:
        /// public enum SearchForType
        ///    {
        ///        Content,
        ///        ECom,
        ///        Map,
        ///        Taxonomy,
        ///        Tags,
        ///        User,
        ///        PageBuilder
        ///    }
        /// </summary>
        /// <param name="searchType">Search type to filter on.</param>
        /// <returns>Hashset of PropertyExpressions to return with search.</returns>
        private HashSet<Expressions.PropertyExpression> GetReturnProperties(SearchData.SearchForType searchType)
        {
            // Content, Taxonomy, Tags and PageBuilder share the content property set. Each case
            // backed by a dictionary builds a new HashSet from the map's values, so adding or
            // removing members does not touch the map itself. Types without a case return null.
            HashSet<Expressions.PropertyExpression> returnProperties;

            switch (searchType)
            {
                case SearchData.SearchForType.Content:
                case SearchData.SearchForType.Taxonomy:
                case SearchData.SearchForType.Tags:
                case SearchData.SearchForType.PageBuilder:
                    returnProperties = new HashSet<Expressions.PropertyExpression>(PropertyMappings.ContentSearchPropertyMap.Values);
                    break;
                case SearchData.SearchForType.ECom:
                    returnProperties = new HashSet<Expressions.PropertyExpression>(PropertyMappings.ProductSearchPropertyMap.Values);
                    break;
                case SearchData.SearchForType.Map:
                    returnProperties = new HashSet<Expressions.PropertyExpression>(PropertyMappings.MapSearchPropertyMap.Values);
                    break;
                case SearchData.SearchForType.User:
                    // The user set is assigned as PropertyMappings exposes it, rather than wrapped
                    // in a new HashSet like the other cases.
                    returnProperties = PropertyMappings.CommunitySearchProperties;
                    break;
                default:
                    returnProperties = null;
                    break;
            }
            return returnProperties;
        }
        #endregion

        #region expression tree
        /// <summary>
        /// Builds the expression tree for the given search request.
        /// </summary>
        /// <param name="request">SearchRequestData received.</param>
        /// <param name="criteria">KeywordSearchCriteria corresponding to search.</param>
        /// <returns>Expression tree for KeywordSearchCriteria.</returns>
        private Expressions.Expression GetExpressionTree(SearchData.SearchRequestData request, KeywordSearchCriteria criteria)
        {
            // Normalises the request, then builds each restriction separately and ANDs the
            // non-null ones in a fixed order: tag, folder, content type, taxonomy, language,
            // metadata, friends. User searches skip the folder and language filters and get
            // community-type and optional friends restrictions instead.
            Expressions.Expression expressionTree = null;

            // These assignments write back to the request. A Tags search becomes a Content search
            // over tag documents, while ECom and PageBuilder set SearchFor so the content-type
            // switch picks the product or page builder restriction.
            switch (request.SearchObjectType)
            {
                case SearchData.SearchForType.Tags:
                    request.SearchObjectType = SearchData.SearchForType.Content;
                    request.SearchFor = SearchDocumentType.tags;
                    break;
                case SearchData.SearchForType.ECom:
                    request.SearchFor = SearchDocumentType.products;
                    break;
                case SearchData.SearchForType.PageBuilder:
                    request.SearchFor = SearchDocumentType.pageBuilder;
                    break;
            }

            Expressions.Expression searchRestriction = null;
            // Set the searchText and ImplicitAnd on the KeywordCriteria
            if (request.SearchFor == SearchDocumentType.tags)
            {
                // In a tag search the text becomes a restriction on the Tags property and
                // SetSearchText is skipped. QueryText and ImplicitAnd therefore keep the
                // criteria's defaults.
                searchRestriction = GetTagRestriction(request.SearchText);
            }
            else
            {
                SetSearchText(request.SearchText, criteria, request.SearchType);
            }

            Expressions.Expression folderRestriction = null;

            if (request.SearchObjectType != SearchData.SearchForType.User)
            {
                // Add the folder restriction, if any
                if (request.FolderID > 0 || string.IsNullOrEmpty(request.MultipleFolders)==false || (request.FolderID == 0 && !request.Recursive))
                {
                    // A folder filter is added for a positive folder, a non-empty multiple-folders
                    // list, or folder 0 searched non-recursively. Folder 0 searched recursively
                    // means the whole tree and adds nothing.
                    folderRestriction = GetFolderRestriction(request.FolderID, request.MultipleFolders, request.Recursive);
                }
            }

            Expressions.Expression contentTypeRestriction = null;
            Expressions.Expression friendsRestriction = null;
            if (request.SearchObjectType != SearchData.SearchForType.User)
            {
                // Document types without a case in GetContentTypeRestriction, such as tags, return
                // null and add no type filter.
                contentTypeRestriction = GetContentTypeRestriction(request.SearchFor);
            }
            else if (request.SearchObjectType == SearchData.SearchForType.User)
            {
                contentTypeRestriction = GetCommunityTypeRestriction();
                // get friends restriction
                if (request.FriendsOnly && request.UserId > 0)
                {
                    // Friends filtering needs both FriendsOnly and a positive UserId. Otherwise a
                    // user search covers all users and groups of the community types.
                    friendsRestriction = GetFriendsRestriction(request.UserId);
                }
            }

            Expressions.Expression taxRestriction = null;
            if (!string.IsNullOrEmpty(request.Category))
            {
                taxRestriction = GetTaxonomyRestriction(request.Category, request.TaxOperator);
            }
            Expressions.Expression langRestriction = null;
            if (request.SearchObjectType != SearchData.SearchForType.User && request.LanguageID > 0)
            {
                langRestriction = GetLanguageRestriction(request.LanguageID);
            }
            Expressions.Expression metadataRestriction = null;
            if (request.MetaDataNameList != null && request.MetaDataNameList.Length > 0)
            {
                // Metadata filters keep their own AND/OR/NOT structure internally. The combined
                // result is then ANDed like any other restriction.
                metadataRestriction = GetMetadataRestriction(request.MetaDataNameList, request.SearchObjectType);
            }
            if (searchRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, searchRestriction, false);
            }
            if (folderRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, folderRestriction, false);
            }
            if (contentTypeRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, contentTypeRestriction, false);
            }
            if (taxRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, taxRestriction, false);
            }
            if (langRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, langRestriction, false);
            }
            if (metadataRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, metadataRestriction, false);
            }
            if (friendsRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, friendsRestriction, false);
            }
            return expressionTree;
        }

        /// <summary>
        /// Builds the Expression Tree for the NetSearchRequestdata.
        /// </summary>
        /// <param name="request">SearchRequestData object used to build expression tree.</param>
        /// <param name="criteria">KeywordSearchCriteria object to build expression tree.</param>
        /// <returns>Expression tree for KeywordSearchCriteria object.</returns>
        private Expressions.Expression GetExpressionTree(SearchData.ProviderSearchData request, KeywordSearchCriteria criteria)
        {
            // Follows the same normalisation and restriction steps as the SearchRequestData
            // builder, with three differences: SetSearchText uses the two-argument overload, user
            // searches get no friends filter, and there is no metadata restriction. The pieces are
            // joined in the order tag, folder, content type, taxonomy, language.
            Expressions.Expression expressionTree = null;

            switch (request.SearchObjectType)
            {
                case SearchData.SearchForType.Tags:
                    request.SearchObjectType = SearchData.SearchForType.Content;
                    request.SearchFor = SearchDocumentType.tags;
                    break;
                case SearchData.SearchForType.ECom:
                    request.SearchFor = SearchDocumentType.products;
                    break;
                case SearchData.SearchForType.PageBuilder:
                    request.SearchFor = SearchDocumentType.pageBuilder;
                    break;
            }

            Expressions.Expression searchRestriction = null;
            if (request.SearchFor == SearchDocumentType.tags)
            {
                searchRestriction = GetTagRestriction(request.SearchText);
            }
            else
            {
                // The two-argument overload fixes the mode to and, so ImplicitAnd becomes true and
                // the phrase is used as given.
                SetSearchText(request.SearchText, criteria);
            }

            Expressions.Expression folderRestriction = null;
            if (request.SearchObjectType != SearchData.SearchForType.User)
            {
                if (request.FolderId > 0 || !string.IsNullOrEmpty(request.MultipleFolders) || (request.FolderId == 0 && !request.Recursive))
                {
                    folderRestriction = GetFolderRestriction(request.FolderId, request.MultipleFolders, request.Recursive);
                }
            }

            Expressions.Expression langRestriction = null;
            if (request.SearchObjectType != SearchData.SearchForType.User && request.LanguageId > 0)
            {
                langRestriction = GetLanguageRestriction(request.LanguageId);
            }

            Expressions.Expression contentTypeRestriction = null;
            if (request.SearchObjectType != SearchData.SearchForType.User)
            {
                contentTypeRestriction = GetContentTypeRestriction(request.SearchFor);
            }
            else if (request.SearchObjectType == SearchData.SearchForType.User)
            {
                contentTypeRestriction = GetCommunityTypeRestriction();
            }

            Expressions.Expression taxRestriction = null;
            if (!string.IsNullOrEmpty(request.Category))
            {
                taxRestriction = GetTaxonomyRestriction(request.Category, request.TaxOperator);
            }
            if (searchRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, searchRestriction, false);
            }
            if (folderRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, folderRestriction, false);
            }
            if (contentTypeRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, contentTypeRestriction, false);
            }
            if (taxRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, taxRestriction, false);
            }
            if (langRestriction != null)
            {
                AddPropertyToExpressionTree(ref expressionTree, langRestriction, false);
            }

            return expressionTree;
        }

        /// <summary>
        /// Gets the folder restriction for the given folder id.
        /// </summary>
        /// <param name="folderId">The folder id to set restriction for.</param>
        /// <param name="recursive">Is the search going to be recursive?</param>
        /// <returns>Folder restriction expression for given folder.</returns>
        private Expressions.Expression GetFolderRestriction(long folderId, string multipleFolders, bool recursive)
        {
            // Returns null when no folder id is left: either no list and a negative folderId, or a
            // list with no parsable entries.
            Expressions.Expression folderExpression = null;

            //
            // First get the folders list
            //
            List<long> foldersList = new List<long>();

            // A non-empty multipleFolders list takes precedence, and folderId is then ignored.
            // Entries that do not parse as long are skipped, so "5,abc,7" gives folders 5 and 7.
            if (string.IsNullOrEmpty(multipleFolders))
            {
                if (folderId >= 0)
                {
                    foldersList.Add(folderId);
                }
            }
            else
            {
                string[] folders = multipleFolders.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
                foreach (string folder in folders)
                {
                    long tempFolderId = 0;
                    if (long.TryParse(folder, out tempFolderId))
                    {
                        foldersList.Add(tempFolderId);
                    }
                }
            }

            //
            // Now build the folder expression
            // 
            if (recursive)
            {
                // Recursive matching uses the folder id path. If GetFolderPathForID returns
                // "\0\12\34\", it becomes "/0/12/34/"; removing "/0/" gives "12/34/"; trailing
                // slashes are trimmed and one slash is added back, so FolderIdPath is tested with
                // "12/34/". Paths that end up blank or equal to "/0" add nothing. Several folders
                // are ORed.
                foreach (long fId in foldersList)
                {
                    string folderPath = Utils.GetFolderPathForID(fId);
                    if (string.IsNullOrWhiteSpace(folderPath))
                    {
                        // Only a warning is written here. A whitespace-only path is then dropped
                        // by the check below.
                        Provider.logWarningEvent("Invalid folder Id = " + fId.ToString());
                    }
                    folderPath = folderPath.Replace('\\', '/');
                    folderPath = folderPath.Replace("/0/", string.Empty);
                    if (!string.IsNullOrWhiteSpace(folderPath) && folderPath != "/0")
                    {
                        if (folderExpression == null)
                        {
                            folderExpression = new Expressions.ContainsExpression(SearchContentProperty.FolderIdPath, folderPath.TrimEnd(new char[] { '/' }) + "/");
                        }
                        else
                        {
                            folderExpression = folderExpression.Or(new Expressions.ContainsExpression(SearchContentProperty.FolderIdPath, folderPath.TrimEnd(new char[] { '/' }) + "/"));
                        }
                    }
                }
            }
            else
            {
                // Add equal clause to restrict search to only this folder
                foreach (long fId in foldersList)
                {
                    // Non-recursive searches match FolderId exactly, with one equality per folder
                    // ORed together: folders 5 and 7 give FolderId=5 | FolderId=7.
                    if (folderExpression == null)
                    {
                        folderExpression = SearchContentProperty.FolderId.EqualTo(fId);
                    }
                    else
                    {
                        folderExpression = folderExpression.Or(SearchContentProperty.FolderId.EqualTo(fId));
                    }
                }
            }

            return folderExpression;
        }

        /// <summary>
        /// Gets the restriction for given search object type.
        /// </summary>
        /// <param name="documentType">Document type to search.</param>
        /// <returns>Search restriction by document.</returns>
        private Expressions.Expression GetContentTypeRestriction(SearchDocumentType documentType)
        {
            // Maps a document type to accepted ContentType values, plus ContentSubType for html
            // and pageBuilder, and ORs them. The all case instead excludes 201 and 202, the two
            // values GetCommunityTypeRestriction accepts for user searches. Types without a case
            // return null, which means no type filter.
            Expressions.Expression restriction = null;

            switch (documentType)
            {
                case SearchDocumentType.discussionForum: //discussion search
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 1111);
                    break;
                case SearchDocumentType.documents: //doc search
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 101);
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 103));
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9101));
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 102));
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9102));
                    break;
                case SearchDocumentType.html: //HTML search
                    Expressions.Expression htmlRestriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 1); // (!file && !quickcheck)
                    // HTML requires both ContentType 1 and ContentSubType 0. That pair is then
                    // ORed with the other types, giving (1 & subtype 0) | 2 | 9001 | 9002.
                    htmlRestriction &= SearchContentProperty.ContentSubType.EqualTo(0); // && !page builder
                    restriction = htmlRestriction;
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 2)); // || quickcheck
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9001)); // || archive
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9002)); // || archive quickcheck
                    break;
                case SearchDocumentType.images: //image search
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 106); // Images
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9106)); // Images from Content Archive
                    // The third alternative needs ContentType 7 and a Path containing
                    // "/uploadedimages/", so the full restriction is 106 | 9106 | (7 & path).
                    Expressions.Expression retrictImagesInImagesDirectory = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 7);
                    retrictImagesInImagesDirectory &= new Expressions.ContainsExpression(SearchContentProperty.Path, "/uploadedimages/");
                    restriction = restriction.Or(retrictImagesInImagesDirectory); // "regular" images; this is EkMl "AllImages"
                    break;
                case SearchDocumentType.multiMedia://multimedia search
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 104);
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentType, 9104));
                    break;
                case SearchDocumentType.pageBuilder: //page builder search
                    // Page builder matches on ContentSubType 1 or 3 only and does not test
                    // ContentType.
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentSubType, 1);
                    restriction = restriction.Or(new Expressions.EqualsExpression(SearchContentProperty.ContentSubType, 3));
                    break;
                case SearchDocumentType.products: //eCommerce search
                    restriction = new Expressions.EqualsExpression(SearchContentProperty.ContentType, 3333);
                    break;
                case SearchDocumentType.all: //Exclude EWebPage & SmartForms
                    restriction = new Expressions.NotEqualsExpression(SearchContentProperty.ContentType, 201);
                    restriction = restriction.And(new Expressions.NotEqualsExpression(SearchContentProperty.ContentType, 202));
                    break;
            }
            return restriction;
        }

        /// <summary>
        /// Gets the expression for taxononmy restriction.
        /// </summary>
        /// <param name="categories">Categories to be included in search.</param>
        /// <param name="op"></param>
        /// <returns>Expression  tree for taxonomy restriction.</returns>
        private Expressions.Expression GetTaxonomyRestriction(string categories, SearchData.TaxonomyOperator op)
        {
            // Splits categories on commas and joins them left to right. The first category is
            // always required. Later ones are ANDed for and, ORed for or, and ANDed as negations
            // for not. For "a,b,c": and gives a&b&c, or gives a|b|c, not gives a & !b & !c. Each
            // test is a Contains on TaxonomyCategory, and a string made only of commas yields
            // null.
            Expressions.Expression taxExpression = null;
            Expressions.Expression temp = null;

            string[] tax = categories.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
            foreach (string t in tax)
            {
                temp = new Expressions.ContainsExpression(SearchContentProperty.TaxonomyCategory, t);

                if (taxExpression == null)
                {
                    taxExpression = temp;
                }
                else if (op.Equals(SearchData.TaxonomyOperator.and))
                {
                    taxExpression = taxExpression.And(temp);
                }
                else if (op.Equals(SearchData.TaxonomyOperator.or))
                {
                    taxExpression = taxExpression.Or(temp);
                }
                else if (op.Equals(SearchData.TaxonomyOperator.not))
                {
                    taxExpression = taxExpression.And(new Expressions.NotExpression(temp));
                }
            }
            return taxExpression;
        }

        /// <summary>
        /// Gets the restriction for the specified language id.
        /// </summary>
        /// <param name="languageId">Language id to restrict search to.</param>
        /// <returns>Language restriction expression.</returns>
        private Expressions.Expression GetLanguageRestriction(long languageId)
        {
            // Returns null for an id of 0 or below; AddPropertyToExpressionTree ignores null.
            Expressions.EqualsExpression langExpression = null;
            if (languageId > 0)
            {
                langExpression = new Expressions.EqualsExpression(SearchContentProperty.Language, languageId);
            }
            return langExpression;
        }


        /// <summary>
        /// routines to set the search type on the criteria object and return the restricted list of community types.
        /// </summary>
        /// <returns></returns>
        private Expressions.Expression GetCommunityTypeRestriction()
        {
            // Accepts ContentType 201 or 202. ConvertDataTable later reads 201 results as users
            // (ExpiryType 1) and 202 results as groups (ExpiryType 0).
            return (SearchContentProperty.ContentType.EqualTo(201) | SearchContentProperty.ContentType.EqualTo(202));
        }
        /// <summary>
        /// Gets the restriction to the friends of the given user.
        /// </summary>
        /// <param name="userid"></param>
        /// <returns></returns>
        private Expressions.Expression GetFriendsRestriction(long userid)
        {
            // Friends are matched as user ids prefixed with "U", so user 42 is looked up as "U42"
            // in UserFriends.
            return (SearchUserProperty.UserFriends.Contains("U" + userid));
        }

        /// <summary>
        /// Sets the search text and whether OR should be used between the words for search.
        /// </summary>
        /// <param name="phrase">Text to search for.</param>
        /// <param name="criteria">Search criteria.</param>
        /// <param name="type">The type of search to contruct the query with.</param>
        private void SetSearchText(string phrase, KeywordSearchCriteria criteria, SearchData.WebSearchType type)
        {
            // The or and and modes leave the phrase untouched and only set ImplicitAnd. The andnot
            // and near modes strip apostrophes, split on spaces and join the words with an
            // operator: "red blue green" becomes "red AND NOT blue AND NOT green" or "red NEAR
            // blue NEAR green". Any other type behaves like and.
            switch (type)
            {
                case SearchData.WebSearchType.or:
                    criteria.ImplicitAnd = false;
                    break;
                case SearchData.WebSearchType.and:
                    criteria.ImplicitAnd = true;
                    break;
                case SearchData.WebSearchType.andnot:
                    phrase = string.Join(" AND NOT ", GetQueryWords(Escape(phrase)));
                    criteria.ImplicitAnd = true;
                    break;
                case SearchData.WebSearchType.near:
                    phrase = string.Join(" NEAR ", GetQueryWords(Escape(phrase)));
                    criteria.ImplicitAnd = true;
                    break;
                default:
                    criteria.ImplicitAnd = true;
                    break;
            }
            // An empty phrase leaves QueryText unset. This includes andnot or near text made only
            // of spaces or apostrophes, which joins to an empty string.
            if (phrase.Length > 0)
            {
                criteria.QueryText = phrase;
            }
        }

        /// <summary>
        /// Sets the search text and whether OR should be used between the words for search.
        /// </summary>
        /// <param name="phrase">Text to search for.</param>
        /// <param name="criteria">Search criteria.</param>
        private void SetSearchText(string phrase, KeywordSearchCriteria criteria)
        {
            // Fixes the mode to and, so ImplicitAnd is true and the phrase is used unchanged.
            SetSearchText(phrase, criteria, SearchData.WebSearchType.and);
        }

        /// <summary>
        /// Sets the search text and whether OR should be used between the words for search.
        /// </summary>
        /// <param name="phrase">Text to search for.</param>
        /// <returns>Tag restriction expression.</returns>
        private Expressions.Expression GetTagRestriction(string phrase)
        {
            // Text containing "*" becomes a free-text keyword match on Tags, so the wildcard keeps
            // its meaning; other text becomes a Contains on Tags. Empty text returns null, which
            // leaves a tag search with neither a tag filter nor query text.
            Expressions.Expression tagExpression = null;
            if (phrase.Length > 0)
            {
                if (phrase.Contains("*")) // Keywords
                {
                    tagExpression = new Expressions.KeywordExpression(SearchContentProperty.Tags, phrase, KeywordMode.FreeText);
                }
                else // Tag Property
                {
                    tagExpression = new Expressions.ContainsExpression(SearchContentProperty.Tags, phrase); 
                }
            }
            return tagExpression;
        }

        /// <summary>
        /// Gets the restriction for the given metadata.
        /// </summary>
        /// <param name="metadata">metadata to retrieve restriction for.</param>
        /// <returns>metadata restriction expression.</returns>
        private Expressions.Expression GetMetadataRestriction(SearchData.MetaData[] metadata, SearchData.SearchForType type)
        {
            // Builds a nested term collection from the metadata list, then runs four visitor
            // passes in order: NOT, AND, OR, then list. Each pass receives the previous pass's
            // TermCollection, so each later pass sees what the earlier ones produced. The list
            // pass's single Term is converted to the returned expression.
            TermCollection terms = GetTermCollection(metadata, type);
            NotTermVisitor notVisitor = new NotTermVisitor(terms);
            notVisitor.Start();
            AndTermVisitor andVisitor = new AndTermVisitor(notVisitor.TermCollection);
            andVisitor.Start();
            OrTermVisitor orVisitor = new OrTermVisitor(andVisitor.TermCollection);
            orVisitor.Start();
            ListTermVisitor listVisitor = new ListTermVisitor(orVisitor.TermCollection);
            listVisitor.Start();

            return listVisitor.Term.ToExpression();

        }

        /// <summary>
        /// Creates a term collection from the metadata
        /// </summary>
        /// <param name="metadata">metadata to convert into term collection</param>
        /// <returns>TermCollection representing the metadata hierarchy in smartsearch terms</returns>
        private TermCollection GetTermCollection(SearchData.MetaData[] metadata, SearchData.SearchForType type)
        {
            // Precedence values act as parenthesis depth. A rise in precedence pushes that many
            // new groups, each added inside the current one. A fall closes groups after the
            // current operand is added, and the root is never popped. The operator of every item
            // except the last is appended to the group on top after any closing.
            Stack<TermCollection> termHierarchy = new Stack<TermCollection>();
            termHierarchy.Push(new TermCollection { Terms = new List<Term>() });
            for (int i = 0; i < metadata.Length; i++)
            {
                SearchData.MetaData metaData = metadata[i];
                // Example: items A, B, C with precedences 0, 1, 0 and operators and, or. A and And
                // go into the root. B opens one group, and B and Or go into it. C is added to that
                // group, which then closes, giving A AND (B OR C).
                int p = i == 0 ? 0 : metadata[i - 1].Precedence;
                int precedenceDifference = metaData.Precedence - p;
                //if positive difference, create parentheses(s)
                if (precedenceDifference > 0)
                {
                    for (int j = 0; j < precedenceDifference; j++)
                    {
                        //push to top of stack, and add to previous node if not initial node
                        TermCollection newTermCollection = new TermCollection { Terms = new List<Term>() };
                        if (termHierarchy.Count > 0)
                        {
                            termHierarchy.Peek().Terms.Add(newTermCollection);
                        }
                        termHierarchy.Push(newTermCollection);
                    }
                }
                // GetExpression normalises the item's values and builds one comparison for it.
                termHierarchy.Peek().Terms.Add(new Operand { Expression = GetExpression(metaData, type) });
                //if negative difference, match parentheses(s)
                if (precedenceDifference < 0)
                {
                    // The Count > 1 guard keeps the root on the stack even when precedence drops
                    // further than it rose.
                    for (int j = 0; j < Math.Abs(precedenceDifference) && termHierarchy.Count > 1; j++)
                    {
                        termHierarchy.Pop();
                    }
                }
                //keep existing precedence if not last item
                if (i < metadata.Length - 1)
                {
                    // The last item's operator is not used. An operator value without a case adds
                    // nothing, so two operands end up side by side for the visitors.
                    switch (metaData.Operator)
                    {
                        case SearchData.MetaOperator.and:
                            termHierarchy.Peek().Terms.Add(new AndOperator());
                            break;
                        case SearchData.MetaOperator.or:
                            termHierarchy.Peek().Terms.Add(new OrOperator());
                            break;
                        case SearchData.MetaOperator.andnot:
                            // "and" then "not": the NOT pass wraps the next term, as no term
                            // visitor walks an AndNotOperator.
                            termHierarchy.Peek().Terms.AddRange(new Term[] { new AndOperator(), new NotOperator() });
                            break;
                    }
                }
            }
            // Stack.ToArray lists items from top to bottom, so the last element is the root
            // collection that was pushed first. This holds even when groups were left open by
            // rises that were never matched.
            return termHierarchy.ToArray()[termHierarchy.ToArray().Length - 1];
        }

        /// <summary>
        /// Update the MDE metadata values to be certain data types.  In the 
        /// smart forms config editor there is no distinction between bool
        /// and int, stor in MDE as 0 or 1.  We need to convert this to boolean
        /// so the * property will be used and an exception will not be thrown.		 
        /// </summary>
        /// <param name="metaData"></param>
        /// <param name="type"></param>
        private static void UpdateMetadataValue(SearchData.MetaData metaData, SearchData.SearchForType type)
        {
            // Normalises MetaDataValue and MetaDataValue2 by their lowercased runtime type names
            // so the comparison builders can unbox them. Names containing "bool" become bool,
            // names containing "int" (Int16, Int32, Int64, UInt32 and so on) become long, "double"
            // stays double, and "datetime" is reparsed from its string form. Strings and other
            // types are left as they are.
            long longValue;
            double doubleValue;
            bool boolValue;
            DateTime dateValue;
            bool _bProperty = false;
            bool _iProperty = false;

            string valueText = null;
            if (metaData.MetaDataValue != null)
            {
                valueText = metaData.MetaDataValue.ToString();
                // For user searches, metadata named expirytype is mapped onto the content type
                // values used by GetCommunityTypeRestriction, and contenttype onto a boolean.
                // Names are compared trimmed and lowercased.
                if (type == SearchData.SearchForType.User && metaData.MetaName.Trim().ToLower() == "expirytype")
                {
                    _bProperty = true;
                }
                if (type == SearchData.SearchForType.User && metaData.MetaName.Trim().ToLower() == "contenttype")
                {
                    _iProperty = true;
                }
                if (metaData.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool) && bool.TryParse(valueText, out boolValue))
                {
                    metaData.MetaDataValue = boolValue;
                }
                else if (metaData.MetaDataValue.GetType().Name.ToLower() == "long" || metaData.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Int64.TryParse(valueText, out longValue);
                    metaData.MetaDataValue = longValue;
                    // For expirytype, 1 becomes 201L and 0 becomes 202L, matching how
                    // ConvertDataTable turns 201 into ExpiryType 1 and 202 into 0. Other numbers
                    // stay as parsed.
                    if (_bProperty == true && longValue == 1)
                    {
                        metaData.MetaDataValue = 201L;
                    }
                    else if (_bProperty == true && longValue == 0)
                    {
                        metaData.MetaDataValue = 202L;
                    }
                    // For contenttype, any value of 1 or more becomes true and anything lower
                    // becomes false, so 5 gives true and -1 gives false.
                    if (_iProperty == true)
                    {
                        if (longValue >= 1)
                        {
                            metaData.MetaDataValue = true;
                        }
                        else
                        {
                            metaData.MetaDataValue = false;
                        }
                    }
                }
                else if (metaData.MetaDataValue.GetType().Name.ToLower() == "double" && Double.TryParse(valueText, out doubleValue))
                {
                    metaData.MetaDataValue = doubleValue;
                    // Applies the same expirytype mapping to doubles and keeps the double type:
                    // 1.0 gives 201d and 0.0 gives 202d.
                    if (_bProperty == true && doubleValue == 1)
                    {
                        metaData.MetaDataValue = 201d;
                    }
                    else if (_bProperty == true && doubleValue == 0)
                    {
                        metaData.MetaDataValue = 202d;
                    }
                }
                else if (metaData.MetaDataValue.GetType().Name.ToLower() == "datetime" && DateTime.TryParse(valueText, out dateValue))
                {
                    metaData.MetaDataValue = dateValue;
                }
            }
            string value2Text = null;
            // The second value, used as the upper bound of range comparisons, gets the same type
            // normalisation but none of the user-search special cases.
            if (metaData.MetaDataValue2 != null)
            {
                value2Text = metaData.MetaDataValue2.ToString();
                if (metaData.MetaDataValue2.GetType().Name.ToLower().Contains(SmartFormTypeBool) && bool.TryParse(value2Text, out boolValue))
                {
                    metaData.MetaDataValue2 = boolValue;
                }
                else if (metaData.MetaDataValue2.GetType().Name.ToLower() == "long" || metaData.MetaDataValue2.GetType().Name.ToLower().Contains("int"))
                {
                    Int64.TryParse(value2Text, out longValue);
                    metaData.MetaDataValue2 = longValue;
                }
                else if (metaData.MetaDataValue2.GetType().Name.ToLower() == "double" && Double.TryParse(value2Text, out doubleValue))
                {
                    metaData.MetaDataValue2 = doubleValue;
                }
                else if (metaData.MetaDataValue2.GetType().Name.ToLower() == "datetime" && DateTime.TryParse(value2Text, out dateValue))
                {
                    metaData.MetaDataValue2 = dateValue;
                }
            }
        }

        /// <summary>
        /// Gets an expression based on the data comparer and data type of the metadata.
        /// </summary>
        /// <param name="metadata">Metadata to load.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree based on the metadata.</returns>
        private Expressions.Expression GetExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Normalises the values first, so the type checks in the builders see long, bool,
            // double or DateTime. A DataComparer without a case returns null.
            Expressions.Expression expressionTree = null;

            UpdateMetadataValue(metadata, type);

            switch (metadata.DataComparer)
            {
                case SearchData.MetaComparer.equalTo:
                    expressionTree = GetEqualsExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.greaterThan:
                    expressionTree = GetGreaterThanExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.greaterThanEqual:
                    expressionTree = GetGreaterThanOrEqualsExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.lessThan:
                    expressionTree = GetLessThanExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.lessThanEqual:
                    expressionTree = GetLessThanOrEqualsExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.notEqualTo:
                    expressionTree = GetNotEqualsExpression(metadata, type);
                    break;
                case SearchData.MetaComparer.range:
                    expressionTree = GetRangeExpression(metadata, type);
                    break;
            }

            return expressionTree;
        }
        /// <summary>
        /// Get the property based on the metadata name.
        /// </summary>
        /// <param name="metadata">Metadata related to the query.</param>
        /// <param name="type"></param>
        /// <returns></returns>
        private List<Expressions.PropertyExpression> GetDefaultProperty(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Resolves the search properties that a metadata name maps to, looked up by lowercased
            // name. Content-like types (Map included) and ECom return one entry, which is null
            // when the name is unknown; the builders then create a metadata property from the
            // name. User searches may return both a user and a group property, or fall back to a
            // custom property typed by the value. Any other search type returns an empty list.
            List<Expressions.PropertyExpression> properties = new List<Expressions.PropertyExpression>();
            Expressions.PropertyExpression defaultProperty = null;
            switch (type)
            {
                case SearchData.SearchForType.Content:
                case SearchData.SearchForType.Map:
                case SearchData.SearchForType.Taxonomy:
                case SearchData.SearchForType.Tags:
                case SearchData.SearchForType.PageBuilder:
                    if (PropertyMappings.ContentSearchPropertyMap.ContainsKey(metadata.MetaName.ToLower()))
                    {
                        defaultProperty = PropertyMappings.ContentSearchPropertyMap[metadata.MetaName.ToLower()];
                    }
                    properties.Add(defaultProperty); // Is NULL for internal properties, but it doesn't seem to cause a failure in the provider.
                    break;
                case SearchData.SearchForType.ECom:
                    if (PropertyMappings.ProductSearchPropertyMap.ContainsKey(metadata.MetaName.ToLower()))
                    {
                        defaultProperty = PropertyMappings.ProductSearchPropertyMap[metadata.MetaName.ToLower()];
                    }
                    properties.Add(defaultProperty);
                    break;
                case SearchData.SearchForType.User:
                    Expressions.PropertyExpression userProperty = null;
                    if (PropertyMappings.UserSearchPropertyMap.ContainsKey(metadata.MetaName.ToLower()))
                    {
                        userProperty = PropertyMappings.UserSearchPropertyMap[metadata.MetaName.ToLower()];
                        properties.Add(userProperty);
                    }
                    if (PropertyMappings.GroupSearchPropertyMap.ContainsKey(metadata.MetaName.ToLower()))
                    {
                        Expressions.PropertyExpression groupProperty = PropertyMappings.GroupSearchPropertyMap[metadata.MetaName.ToLower()];
                        // The group property is added only when there is no user property or the
                        // two names differ ignoring case. A name shared by both maps therefore
                        // yields one property and one comparison.
                        if (userProperty == null || (userProperty != null && userProperty.Name.ToLower() != groupProperty.Name.ToLower()))
                        {
                            properties.Add(groupProperty);
                        }
                    }

                    if (properties.Count == 0)
                    {
                        Expressions.PropertyExpression otherProperty = null;
                        // An unknown user-search name gets a custom property chosen from the
                        // value's runtime type. An Int64 value gives an integer property, a
                        // Boolean a boolean one, a Double a decimal one, a DateTime a date one,
                        // and anything else, such as a String, a string property.
                        string metaType = metadata.MetaDataValue.GetType().Name.ToLower();
                        if (metaType.Contains("int") || metaType.Contains("long"))
                        {
                            otherProperty = SearchCustomProperty.GetIntegerProperty(metadata.MetaName);
                        }
                        else if (metaType.Contains(SmartFormTypeBool))
                        {
                            otherProperty = SearchCustomProperty.GetBooleanProperty(metadata.MetaName);
                        }
                        else if (metaType.Contains("double"))
                        {
                            otherProperty = SearchCustomProperty.GetDecimalProperty(metadata.MetaName);
                        }
                        else if (metaType.Contains("datetime"))
                        {
                            otherProperty = SearchCustomProperty.GetDateProperty(metadata.MetaName);
                        }
                        else
                        {
                            otherProperty = SearchCustomProperty.GetStringProperty(metadata.MetaName);
                        }
                        properties.Add(otherProperty);
                    }

                    if (properties.Count == 0)
                    {
                        properties.Add(defaultProperty);
                    }
                    break;
            }
            return properties;
        }

        /// <summary>
        /// Gets an equals expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.Expression GetEqualsExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            Expressions.Expression expressionTree = null;
            // Builds one comparison per resolved property and ORs them, so a user/group pair gives
            // user = v | group = v. The branch is chosen by the value's type name. When the
            // property is not of the matching typed class, or is null, a SearchMetadataProperty of
            // that type is created from MetaName instead. An empty property list returns null.
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        // The unboxing cast needs a boxed long. UpdateMetadataValue provides one
                        // for every type whose name contains "int" by reparsing the value as
                        // Int64.
                        expressionTree = prop.EqualTo((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.EqualTo((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    Expressions.BooleanPropertyExpression prop = property as Expressions.BooleanPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetBooleanProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.EqualTo((bool)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.EqualTo((bool)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.EqualTo((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.EqualTo((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.EqualTo((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.EqualTo((DateTime)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.ToString().Contains("*"))
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = new Expressions.KeywordExpression(prop, (string)metadata.MetaDataValue, KeywordMode.FreeText);
                    }
                    else
                    {
                        expressionTree |= new Expressions.KeywordExpression(prop, (string)metadata.MetaDataValue, KeywordMode.FreeText);
                    }
                }
                // Must put String checks moved to last to prevent from returning String even though it is really an int or double etc.  Only need to check Equals, the default comparer. Everything else will return a String type.
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        // Any remaining type is matched as text: ToString is taken and tested with
                        // Contains.
                        expressionTree = new Expressions.ContainsExpression(prop, metadata.MetaDataValue.ToString());
                    }
                    else
                    {
                        expressionTree |= new Expressions.ContainsExpression(prop, metadata.MetaDataValue.ToString());
                    }
                }
            }
            return expressionTree;
        }

        /// <summary>
        /// Gets an GreaterThan expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.GreaterThanExpression GetGreaterThanExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Uses the same property resolution and per-type branches as GetEqualsExpression, with
            // GreaterThan as the comparison. Boolean values throw InvalidOperationException. The
            // final branch casts the value to string, so it must hold a string.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);

            // An empty property list returns null before any branch runs.
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.GreaterThanExpression;
            }

            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThan((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThan((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    throw new InvalidOperationException("Greater than expression is not valid for boolean values.");
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThan((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThan((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThan((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThan((DateTime)metadata.MetaDataValue);
                    }
                }
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThan((string)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThan((string)metadata.MetaDataValue);
                    }
                }
            }
            return expressionTree as Expressions.GreaterThanExpression;
        }

        /// <summary>
        /// Gets an GreaterThanOrEquals expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.GreaterThanOrEqualsExpression GetGreaterThanOrEqualsExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Follows the GetGreaterThanExpression pattern with GreaterThanOrEqualTo. Results for
            // several properties are ORed, and booleans throw InvalidOperationException.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.GreaterThanOrEqualsExpression;
            }

            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThanOrEqualTo((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThanOrEqualTo((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    throw new InvalidOperationException("Greater than or equal to expression is not valid for boolean values.");
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThanOrEqualTo((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThanOrEqualTo((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThanOrEqualTo((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThanOrEqualTo((DateTime)metadata.MetaDataValue);
                    }
                }
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.GreaterThanOrEqualTo((string)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.GreaterThanOrEqualTo((string)metadata.MetaDataValue);
                    }
                }
            }
            return expressionTree as Expressions.GreaterThanOrEqualsExpression;
        }

        /// <summary>
        /// Gets an LessThan expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.LessThanExpression GetLessThanExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Follows the same pattern with LessThan: property resolution, per-type branches, OR
            // across properties, and an exception for booleans.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.LessThanExpression;
            }

            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThan((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThan((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    throw new InvalidOperationException("Less than expression is not valid for boolean values.");
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThan((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThan((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThan((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThan((DateTime)metadata.MetaDataValue);
                    }
                }
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThan((string)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThan((string)metadata.MetaDataValue);
                    }
                }
            }
            return expressionTree as Expressions.LessThanExpression;
        }

        /// <summary>
        /// Gets an LessThanOrEquals expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.LessThanOrEqualsExpression GetLessThanOrEqualsExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Follows the same pattern with LessThanOrEqualTo. Integer kinds need the long
            // produced by UpdateMetadataValue for the unboxing cast.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.LessThanOrEqualsExpression;
            }

            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThanOrEqualTo((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThanOrEqualTo((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    throw new InvalidOperationException("Less than or equal to expression is not valid for boolean values.");
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThanOrEqualTo((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThanOrEqualTo((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThanOrEqualTo((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThanOrEqualTo((DateTime)metadata.MetaDataValue);
                    }
                }
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.LessThanOrEqualTo((string)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.LessThanOrEqualTo((string)metadata.MetaDataValue);
                    }
                }
            }
            return expressionTree as Expressions.LessThanOrEqualsExpression;
        }

        /// <summary>
        /// Gets an NotEquals expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.NotEqualsExpression GetNotEqualsExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Uses the same structure as the other comparison builders with NotEqualTo. Unlike the
            // ordering comparisons, booleans are allowed here and are compared with NotEqualTo on
            // a boolean property.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.NotEqualsExpression;
            }
            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.NotEqualTo((long)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree = prop.NotEqualTo((long)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    Expressions.BooleanPropertyExpression prop = property as Expressions.BooleanPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetBooleanProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.NotEqualTo((bool)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.NotEqualTo((bool)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.NotEqualTo((double)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.NotEqualTo((double)metadata.MetaDataValue);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.NotEqualTo((DateTime)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.NotEqualTo((DateTime)metadata.MetaDataValue);
                    }
                }
                else
                {
                    Expressions.StringPropertyExpression prop = property as Expressions.StringPropertyExpression;
                    if (prop is null)
                    {
                        prop = SearchMetadataProperty.GetStringProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = prop.NotEqualTo((string)metadata.MetaDataValue);
                    }
                    else
                    {
                        expressionTree |= prop.NotEqualTo((string)metadata.MetaDataValue);
                    }
                }
            }
            return expressionTree as Expressions.NotEqualsExpression;
        }

        /// <summary>
        /// Gets an Range expression based on the metadata given.
        /// </summary>
        /// <param name="metadata">Metadata to retrieve expression for.</param>
        /// <param name="type"></param>
        /// <returns>Expression tree starting with the metadata passed.</returns>
        private Expressions.AndExpression GetRangeExpression(SearchData.MetaData metadata, SearchData.SearchForType type)
        {
            // Matches values strictly between MetaDataValue and MetaDataValue2, so both endpoints
            // are excluded. MetaDataValue2 must hold the same normalised type as MetaDataValue for
            // the casts to succeed. Booleans, and any type other than integer kinds, double or
            // DateTime, throw InvalidOperationException.
            Expressions.Expression expressionTree = null;
            List<Expressions.PropertyExpression> properties = GetDefaultProperty(metadata, type);
            if (properties == null || properties.Count <= 0)
            {
                return expressionTree as Expressions.AndExpression;
            }

            foreach (Expressions.PropertyExpression property in properties)
            {
                if (metadata.MetaDataValue.GetType().Name.ToLower() == "long" || metadata.MetaDataValue.GetType().Name.ToLower().Contains("int"))
                {
                    Expressions.IntegerPropertyExpression prop = property as Expressions.IntegerPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetIntegerProperty(metadata.MetaName);
                    }
                    long lowerBound = (long)metadata.MetaDataValue;
                    long upperBound = (long)metadata.MetaDataValue2;
                    // check for bounds
                    if (upperBound < lowerBound)
                    {
                        // Reversed bounds are swapped. Values 10 and 3 give (prop > 3) & (prop <
                        // 10), so for integers 4 through 9 match.
                        long temp = lowerBound;
                        lowerBound = upperBound;
                        upperBound = temp;
                    }

                    if (expressionTree == null)
                    {
                        expressionTree = (prop > lowerBound) & (prop < upperBound);
                    }
                    else
                    {
                        expressionTree |= (prop > lowerBound) & (prop < upperBound);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower().Contains(SmartFormTypeBool))
                {
                    throw new InvalidOperationException("Range expression is not supported for boolean values.");
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "double")
                {
                    Expressions.DecimalPropertyExpression prop = property as Expressions.DecimalPropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDecimalProperty(metadata.MetaName);
                    }
                    Double lowerBound = (Double)metadata.MetaDataValue;
                    Double upperBound = (Double)metadata.MetaDataValue2;
                    // check for bounds
                    if (upperBound < lowerBound)
                    {
                        Double temp = lowerBound;
                        lowerBound = upperBound;
                        upperBound = temp;
                    }
                    if (expressionTree == null)
                    {
                        expressionTree = (prop > lowerBound) & (prop < upperBound);
                    }
                    else
                    {
                        expressionTree |= (prop > lowerBound) & (prop < upperBound);
                    }
                }
                else if (metadata.MetaDataValue.GetType().Name.ToLower() == "datetime")
                {
                    Expressions.DatePropertyExpression prop = property as Expressions.DatePropertyExpression;
                    if (prop == null)
                    {
                        prop = SearchMetadataProperty.GetDateProperty(metadata.MetaName);
                    }
                    if (expressionTree == null)
                    {
                        // Date bounds are used in the order given, with no swap.
                        expressionTree = (prop > (DateTime)metadata.MetaDataValue) & (prop < (DateTime)metadata.MetaDataValue2);
                    }
                    else
                    {
                        expressionTree |= (prop > (DateTime)metadata.MetaDataValue) & (prop < (DateTime)metadata.MetaDataValue2);
                    }
                }
                else
                {
                    throw new System.InvalidOperationException("Range expression is not supported for boolean values.");
                }
            }
            return expressionTree as Expressions.AndExpression;
        }
        #endregion

        #region datatable

        /// <summary>
        /// Gets columns to return based on search type.
        /// </summary>
        /// <param name="searchType">Search type to retrieve columns to return for.</param>
        /// <returns>List of columns to return.</returns>
        private List<string> GetColumnList(SearchData.SearchForType searchType)
        {
            // Returns the DataTable column names for a search type. Map and every type without its
            // own case share the same content list; User adds user fields such as ExpiryType and
            // FolderName; ECom adds the product fields. ConvertDataTable maps each name to a
            // property by its lowercased form.
            string columnList;
            switch (searchType)
            {
                case SearchData.SearchForType.Map:
                    columnList = "ContentID64,ContentLanguage,FolderID64,ContentType,EDescription,DocTitle,DocAuthor,DocLastAuthor,QuickLink,MapLongitude,MapLatitude,MapAddress,TaxCategory,Path,MapDate,DocKeywords,Rank,Characterization,CMSSize,DateCreated,DateModified,FileName,EBuyable";
                    break;
                case SearchData.SearchForType.User:
                    columnList = "ContentID64,ContentLanguage,FolderID64,ContentType,EDescription,DocTitle,QuickLink,MapLongitude,MapLatitude,MapAddress,TaxCategory,DocKeywords,doccomments,docsubject,docauthor,doclastauthor,Path,MapDate,FolderName,ExpiryType,docappname,FileName,Rank,CMSSize,DateCreated,DateModified,Characterization";
                    break;
                case SearchData.SearchForType.ECom:
                    columnList = "ContentID64,ContentLanguage,FolderID64,ContentType,EDescription,DocTitle,QuickLink,MapLongitude,MapLatitude,MapAddress,TaxCategory,Path,MapDate,DocKeywords,EProductType,ESkuNumber,ESizeMeasure,EHeight,EWidth,ELength,EWeight,EWeightMeasure,EReorderLevel,EPurchased,EImage,ECurrencyId,EListPrice,ESalePrice,Rank,EBuyable,DocLastAuthor,CMSSize,DateCreated,DateModified,Characterization";
                    break;
                default:
                    columnList = "ContentID64,ContentLanguage,FolderID64,ContentType,EDescription,DocTitle,DocAuthor,DocLastAuthor,QuickLink,MapLongitude,MapLatitude,MapAddress,TaxCategory,Path,MapDate,DocKeywords,Rank,Characterization,CMSSize,DateCreated,DateModified,FileName,EBuyable";
                    break;
            }
            // Split drops empty entries, so a stray comma in a list does not add a blank column.
            return new List<string>(columnList.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries));
        }

        #endregion

        #region special character replacement

        /// <summary>
        /// ReplaceInvalidPropertyCharacters
        /// </summary>
        /// <param name="input">string with potentially invalid xml characters</param>
        /// <param name="replacement">replacement character(s)</param>
        /// <returns>The same input string without any invalid xml characters</returns>
        public string ReplaceInvalidPropertyCharacters(string input, string replacement)
        {
            // Runs String.Replace once for each entry of InvalidPropertyChars, in order. The input
            // must not be null; an empty input comes back empty.
            string output = input;
            foreach (string character in InvalidPropertyChars)
            {
                output = output.Replace(character, replacement);
            }
            return output;
        }

        /// <summary>
        /// Replaces special characters in search request with blank space
        /// </summary>
        /// <param name="input">string with potentially invalid search characters</param>
        /// <param name="replacement">replacement character(s)</param>
        /// <returns>The same input string without any invalid search characters</returns>
        private string ReplaceInvalidSearchCharacters(string input, string replacement)
        {
            // Runs the same loop over InvalidSearchChars. Characters that list leaves out, such as
            // "*" and ":", survive unchanged.
            string output = input;
            foreach (string character in InvalidSearchChars)
            {
                output = output.Replace(character, replacement);
            }
            return output;
        }

        #endregion

        #region smartform

        /// <summary>
        /// GetXmlFieldData
        /// </summary>
        /// <param name="package_xslt"></param>
        /// <returns></returns>
        public List<XmlFieldData> GetXmlFieldData(string package_xslt)
        {
            // Extracts smart-form field descriptions from a packaged design with two XSLT files
            // under ~/workarea/contentdesigner/. unpackageDesign.xslt runs first; its output is
            // wrapped in a <smart_form_fields> root and passed to DesignToFieldList.xslt. Without
            // an HTTP context the method returns an empty list, because the files are located
            // through Request.MapPath.
            List<XmlFieldData> fieldsdata = new List<XmlFieldData>();
            if (System.Web.HttpContext.Current != null)
            {
                string xsltPath = System.Web.HttpContext.Current.Request.MapPath("~/workarea/contentdesigner/");
                // The first transform is not guarded, so its errors reach the caller.
                // GetXmlFieldsData and the id-and-xpath lookup catch them.
                string outUnpack = MakeXsltTransform(package_xslt, xsltPath + "unpackageDesign.xslt");
                string outToField;
                try
                {
                    outToField = MakeXsltTransform("<smart_form_fields>" + outUnpack + "</smart_form_fields>", xsltPath + "DesignToFieldList.xslt");
                }
                catch (Exception)
                {
                    // A failed second transform yields an empty field list rather than an error.
                    outToField = null;
                }

                if (!String.IsNullOrEmpty(outToField) && !String.IsNullOrEmpty(outToField))
                {
                    using (System.Xml.XmlReader reader = System.Xml.XmlReader.Create(new System.IO.StringReader(outToField)))
                    {
                        // Reads the first "field" element and then only its following siblings.
                        // Each one contributes its name, datatype, basetype, xpath and title
                        // attributes, and Indexed defaults to "False" when the attribute is
                        // absent.
                        if (reader.ReadToFollowing("field"))
                        {
                            do
                            {
                                XmlFieldData fieldData = new XmlFieldData();
                                fieldData.Name = reader.GetAttribute("name");
                                fieldData.DataType = reader.GetAttribute("datatype");
                                fieldData.BaseType = reader.GetAttribute("basetype");
                                fieldData.XPath = reader.GetAttribute("xpath");
                                fieldData.Title = reader.GetAttribute("title");
                                fieldData.Indexed = reader.GetAttribute("indexed") ?? bool.FalseString;
                                fieldsdata.Add(fieldData);
                            } while (reader.ReadToNextSibling("field"));
                        }
                    }
                }
            }
            return fieldsdata;
        }

        public XmlFieldData GetXmlFieldData(List<XmlFieldData> fields, string xpath)
        {
            // Returns the first field whose XPath equals xpath ignoring case (invariant culture),
            // or null. The loop condition stops at the first match. An exception, such as one from
            // a field with a null XPath, ends the search with the result found so far.
            XmlFieldData fieldData = null;
            try
            {
                for (int index = 0; index < fields.Count && fieldData == null; index++)
                {
                    if (xpath.ToLowerInvariant() == fields[index].XPath.ToLowerInvariant())
                    {
                        fieldData = fields[index];
                    }
                }
            }
            catch (Exception)
            {
            }
            return fieldData;
        }

        public List<XmlFieldData> GetXmlFieldsData(long xmlConfigId)
        {
            // Runs the get_smartformconfig stored procedure against the Enterprise Library default
            // database and parses column 1 of each row. Each row replaces the previous result, so
            // the last row that parses wins, and a row whose parse throws keeps the earlier
            // result. No rows or a failing query return null.
            List<XmlFieldData> fieldsData = null;
            var factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            var db = factory.CreateDefault();
            using (var cmd = db.GetStoredProcCommand("get_smartformconfig"))
            {
                // The id is passed as a string parameter named inXmlColId, so 15 is sent as "15".
                db.AddInParameter(cmd, "inXmlColId", DbType.String, xmlConfigId.ToString());
                try
                {
                    using (var reader = db.ExecuteReader(cmd))
                    {
                        while (reader.Read())
                        {
                            // Only the second column is read, cast directly to string. A failure
                            // here is outside the inner try, so it ends the whole row loop through
                            // the outer catch and keeps whatever was collected.
                            var config = ((string)reader[1]);
                            try
                            {
                                fieldsData = GetXmlFieldData(config);
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
                catch (Exception)
                {          
                }
            }
            return fieldsData;
        }

        /// <summary>
        /// GetXmlFieldData
        /// </summary>
        /// <param name="xmlConfigId"></param>
        /// <param name="xpath"></param>
        /// <returns></returns>
        private XmlFieldData GetXmlFieldData(long xmlConfigId, string xpath)
        {
            // Runs the same query as GetXmlFieldsData, but searches each row's fields for the
            // xpath and keeps the first match across rows. After a match, later rows are still
            // read and parsed but not searched. Errors are swallowed and give null.
            XmlFieldData fieldData = null;
            var factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            var db = factory.CreateDefault();
            using (var cmd = db.GetStoredProcCommand("get_smartformconfig"))
            {
                db.AddInParameter(cmd, "inXmlColId", DbType.String, xmlConfigId.ToString());
                try
                {
                    using (var reader = db.ExecuteReader(cmd))
                    {
                        while (reader.Read())
                        {
                            var config = ((string)reader[1]);
                            try
                            {
                                var fields = GetXmlFieldData(config);
                                for (int index = 0; index < fields.Count && fieldData == null; index++)
                                {
                                    if (xpath.ToLowerInvariant() == fields[index].XPath.ToLowerInvariant())
                                    {
                                        fieldData = fields[index];
                                    }
                                }
                            }
                            catch (Exception)
                            {
                            }
                        }
                    }
                }
                catch (Exception)
                {
                }
            }
            return fieldData;
        }

        public string GetSmartFormPropertyType(string xpath, long xmlConfigId)
        {
            // Looks up the field by xpath in the stored configuration and returns one of the five
            // type constants, or an empty string when the field is not found. Each call goes to
            // the database.
            var fieldData = GetXmlFieldData(xmlConfigId, xpath);
            if (fieldData == null)
            {
                return string.Empty;
            }
            string outerType;
            switch (fieldData.BaseType.ToLower())
            {
                case SmartFormTypeText:
                    outerType = SmartFormTypeText;
                    break;
                case "number":
                    outerType = SmartFormTypeDecimal;
                    break;
                case "calendar":
                    outerType = SmartFormTypeDate;
                    break;
                case "checkbox":
                    outerType = SmartFormTypeBool;
                    break;
                default:
                    outerType = SmartFormTypeText;
                    break;
            }
            // Maps schema-style data type names onto the constants: "positiveinteger" and
            // "percent" give "integer", "decnum2" and "float" give "decimal", "date" gives "date",
            // "boolean" gives "bool", and anything else, such as "anyuri" or "choice", gives
            // "text".
            switch (fieldData.DataType.ToLower())
            {
                case "string":
                    outerType = SmartFormTypeText;
                    break;
                case "integer":
                case "byte":
                case "int":
                case "long":
                case "negativeinteger":
                case "nonpositiveinteger":
                case "positiveinteger":
                case "short":
                case "unsignedbyte":
                case "unsignedint":
                case "unsignedlong":
                case "unsignedshort":
                case "nonnegativeinteger":
                case "nonnegint":
                case "nonneg":
                case "percent":
                    outerType = SmartFormTypeInt;
                    break;
                case "decimal":
                case "float":
                case "double":
                case "decnum":
                case "decnum2":
                    outerType = SmartFormTypeDecimal;
                    break;
                case "date":
                    outerType = SmartFormTypeDate;
                    break;
                case "boolean":
                    outerType = SmartFormTypeBool;
                    break;
                case "anyuri":
                case "choice":
                case "selection":
                default:
                    outerType = SmartFormTypeText;
                    break;
            }
            return outerType;
        }

        #endregion smartform

        #region indexed search
        /// <summary>
        /// Gets the sort order for a smart form index search.
        /// </summary>
        /// <param name="request">Smart Form search request.</param>
        /// <returns>Sort order list for the query.</returns>
        private List<OrderData> GetIndexSearchSortOrder(SearchData.IndexSearchRequestData request)
        {
            // Builds a one-entry sort list that is descending unless the request asks for
            // Ascending. Without a custom order, the OrderBy enum is mapped through OrderMap.
            OrderData order = null;

            if (string.IsNullOrEmpty(request.CustomOrderBy))
            {
                order = new OrderData(PropertyMappings.OrderMap[request.OrderBy], OrderDirection.Descending);
            }
            else
            {
                // A custom order containing "/" is taken as a smart-form field xpath, and its
                // stored type picks the property kind. Bool sorts as an integer, and an unknown
                // field, which returns an empty type, sorts as a string. For example,
                // "/root/price" stored as decimal gives a descending decimal property.
                if (request.CustomOrderBy.Contains("/"))
                {
                    string type = GetSmartFormPropertyType(request.CustomOrderBy, request.XmlConfigID);
                    switch (type)
                    {
                        case SmartFormTypeBool:
                        case SmartFormTypeInt:
                            order = new OrderData(SearchSmartFormProperty.GetIntegerProperty(request.CustomOrderBy), OrderDirection.Descending);
                            break;
                        case SmartFormTypeDate:
                            order = new OrderData(SearchSmartFormProperty.GetDateProperty(request.CustomOrderBy), OrderDirection.Descending);
                            break;
                        case SmartFormTypeDecimal:
                            order = new OrderData(SearchSmartFormProperty.GetDecimalProperty(request.CustomOrderBy), OrderDirection.Descending);
                            break;
                        default:
                            order = new OrderData(SearchSmartFormProperty.GetStringProperty(request.CustomOrderBy), OrderDirection.Descending);
                            break;
                    }
                }
                else
                {
                    string metaname = request.CustomOrderBy;
                    // Otherwise the name is looked up in the content map first, then through the
                    // metadata table by GetCustomPropertyExpression, which falls back to Rank.
                    if (PropertyMappings.ContentSearchPropertyMap.ContainsKey(metaname.ToLower()))
                    {
                        Expressions.PropertyExpression property = PropertyMappings.ContentSearchPropertyMap[metaname.ToLower()];
                        order = new OrderData(property, OrderDirection.Descending);
                    }
                    else
                    {
                        Expressions.PropertyExpression property = GetCustomPropertyExpression(metaname);
                        order = new OrderData(property, OrderDirection.Descending);
                    }
                }
            }
            if (order != null)
            {
                if (request.OrderDirection == SearchData.WebSearchOrderByDirection.Ascending)
                {
                    order.Direction = OrderDirection.Ascending;
                }
            }
            return new List<OrderData>(new OrderData[] { order });
        }

        /// <summary>
        /// Gets the index search property for specified xml configuration id.
        /// </summary>
        /// <param name="request">Request details.</param>
        /// <returns>Expression for xml configuration id restriction.</returns>
        private Expressions.Expression GetXmlConfigIdRestriction(SearchData.IndexSearchRequestData request)
        {
            // Matches items by their XmlConfigId property, using the request's value as given.
            return new Expressions.EqualsExpression(SearchContentProperty.XmlConfigId, request.XmlConfigID);
        }

        /// <summary>
        /// Gets the smart forms properties to search on.
        /// </summary>
        /// <param name="request">Smart Forms Request.</param>
        /// <returns>Expression object of the properties to search on.</returns>
        private Expressions.Expression GetIndexSearchProperties(SearchData.IndexSearchRequestData request)
        {
            // Turns each filled-in smart-form field into a typed comparison on its xpath and joins
            // the results with OR, or with AND when IndexSearchOperator is and. Fields with an
            // empty value or xpath, or whose xpath is xmlconfigid in any case, are skipped. So are
            // values that do not parse for their type.
            Expressions.Expression expressionTree = null;
            Expressions.Expression propertyExpress = null;
            Expressions.Expression multiSelectionExpress = null;
            List<XmlFieldData> fieldsData = null;
            bool orOperator = true;
            if (request.IndexSearchOperator == SearchData.IndexSearchType.and)
            {
                orOperator = false;
            }
            if (request.IndexSearchFieldList != null && request.IndexSearchFieldList.Length > 0)
            {
                foreach (SearchData.IndexSearchFieldData searchField in request.IndexSearchFieldList)
                {
                    if (searchField.Value.Length > 0 && !string.IsNullOrEmpty(searchField.XPath) &&
                        !searchField.XPath.ToLower().Equals("xmlconfigid"))
                    {
                        switch (searchField.DataType)
                        {
                            case SearchData.XMLDataType.Boolean:
                                bool boolValue = false;
                                // Only "true" in any case gives true. Every other value, such as
                                // "yes" or "1", searches for false.
                                if (searchField.Value.ToLower() == "true")
                                {
                                    boolValue = true;
                                }
                                propertyExpress = new Expressions.EqualsExpression(SearchSmartFormProperty.GetBooleanProperty(searchField.XPath), boolValue);
                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                continue;
                            case SearchData.XMLDataType.Date:
                                DateTime dateValue, dateRangeValue;
                                // Dates are parsed with the invariant culture, and a value that
                                // fails to parse skips the field entirely.
                                if (!DateTime.TryParse(searchField.Value, CultureInfo.InvariantCulture,
                                    DateTimeStyles.None, out dateValue))
                                {
                                    continue;
                                }
                                switch (searchField.SearchType)
                                {
                                    case SearchData.XMLSearchRangeType.EqualTo:
                                        propertyExpress = new Expressions.EqualsExpression(SearchSmartFormProperty.GetDateProperty(searchField.XPath), dateValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.GreaterThan:
                                        // GreaterThan and LessThan are inclusive here and map to
                                        // >= and <=, unlike the strict comparisons built for
                                        // metadata ranges.
                                        propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetDateProperty(searchField.XPath), dateValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.LessThan:
                                        propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetDateProperty(searchField.XPath), dateValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.Between:
                                        if (!DateTime.TryParse(searchField.RangeValue, CultureInfo.InvariantCulture,
                                           DateTimeStyles.None, out dateRangeValue))
                                        {
                                            continue;
                                        }
                                        // Between builds its own group (prop >= value AND prop <=
                                        // range) and then joins that group with the request
                                        // operator. If RangeValue does not parse, the whole field
                                        // is skipped.
                                        multiSelectionExpress = null;
                                        propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetDateProperty(searchField.XPath), dateValue);
                                        AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                        propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetDateProperty(searchField.XPath), dateRangeValue);
                                        AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                        AddPropertyToExpressionTree(ref expressionTree, multiSelectionExpress, orOperator);
                                        break;
                                    default:
                                        break;
                                }
                                continue;
                            case SearchData.XMLDataType.Multiselection:
                            case SearchData.XMLDataType.Selection:
                                // Each comma-separated choice becomes a Contains test, and the
                                // tests are ORed within the field: "red,blue" gives red | blue. A
                                // value made only of commas adds nothing.
                                string[] multipleValues = searchField.Value.Split(new string[] { "," }, StringSplitOptions.RemoveEmptyEntries);
                                multiSelectionExpress = null;
                                for (int index = 0; index < multipleValues.Length; index++)
                                {
                                    propertyExpress = new Expressions.ContainsExpression(SearchSmartFormProperty.GetStringProperty(searchField.XPath), multipleValues[index]);
                                    AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, true);
                                }
                                if (multiSelectionExpress == null)
                                    continue;
                                AddPropertyToExpressionTree(ref expressionTree, multiSelectionExpress, orOperator);
                                continue;
                            case SearchData.XMLDataType.Number:
                                {
                                    // The configuration's field list is fetched from the database
                                    // on the first Number field and reused by later ones once
                                    // loaded. While it stays null, numbers are handled as
                                    // integers.
                                    if (fieldsData == null)
                                    {
                                        fieldsData = GetXmlFieldsData(request.XmlConfigID);
                                    }
                                    XmlFieldData fieldData = null;
                                    if (fieldsData != null)
                                    {
                                        fieldData = GetXmlFieldData(fieldsData, searchField.XPath);
                                    }
                                    // Decimal handling applies when the stored data type is
                                    // decimal, float, double, decnum or decnum2. Otherwise, or
                                    // when the field is not found, control leaves this block and
                                    // takes the integer path below.
                                    bool isDecimal = fieldData != null && fieldData.DataType != null && ((fieldData.DataType.ToLower() == SmartFormTypeDecimal) || (fieldData.DataType.ToLower() == "float") || (fieldData.DataType.ToLower() == "double") || (fieldData.DataType.ToLower() == "decnum") || (fieldData.DataType.ToLower() == "decnum2"));
                                    if (isDecimal)
                                    {
                                        double decimalValue, decimalRangeValue;
                                        // double.TryParse uses the current culture here, while
                                        // dates use the invariant culture.
                                        if (!double.TryParse(searchField.Value, out decimalValue))
                                        {
                                            continue;
                                        }
                                        switch (searchField.SearchType)
                                        {
                                            case SearchData.XMLSearchRangeType.EqualTo:
                                                propertyExpress = new Expressions.EqualsExpression(SearchSmartFormProperty.GetDecimalProperty(searchField.XPath), decimalValue);
                                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                                break;
                                            case SearchData.XMLSearchRangeType.GreaterThan:
                                                propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetDecimalProperty(searchField.XPath), decimalValue);
                                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                                break;
                                            case SearchData.XMLSearchRangeType.LessThan:
                                                propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetDecimalProperty(searchField.XPath), decimalValue);
                                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                                break;
                                            case SearchData.XMLSearchRangeType.Between:
                                                if (!double.TryParse(searchField.RangeValue, out decimalRangeValue))
                                                {
                                                    continue;
                                                }
                                                multiSelectionExpress = null;
                                                propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetDecimalProperty(searchField.XPath), decimalValue);
                                                AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                                propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetDecimalProperty(searchField.XPath), decimalRangeValue);
                                                AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                                AddPropertyToExpressionTree(ref expressionTree, multiSelectionExpress, orOperator);
                                                break;
                                            default:
                                                break;
                                        }
                                        continue;
                                    }
                                }

                                long integerValue;
                                int integerRangeValue;
                                // Integer values parse as long, but the Between upper bound parses
                                // as int, so a RangeValue outside the Int32 range skips the field.
                                // For value 5 and range 9 the group is prop >= 5 & prop <= 9.
                                if (!long.TryParse(searchField.Value, out integerValue))
                                {
                                    continue;
                                }
                                switch (searchField.SearchType)
                                {
                                    case SearchData.XMLSearchRangeType.EqualTo:
                                        propertyExpress = new Expressions.EqualsExpression(SearchSmartFormProperty.GetIntegerProperty(searchField.XPath), integerValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.GreaterThan:
                                        propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetIntegerProperty(searchField.XPath), integerValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.LessThan:
                                        propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetIntegerProperty(searchField.XPath), integerValue);
                                        AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                        break;
                                    case SearchData.XMLSearchRangeType.Between:
                                        if (!int.TryParse(searchField.RangeValue, out integerRangeValue))
                                        {
                                            continue;
                                        }
                                        multiSelectionExpress = null;
                                        propertyExpress = new Expressions.GreaterThanOrEqualsExpression(SearchSmartFormProperty.GetIntegerProperty(searchField.XPath), integerValue);
                                        AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                        propertyExpress = new Expressions.LessThanOrEqualsExpression(SearchSmartFormProperty.GetIntegerProperty(searchField.XPath), (long)integerRangeValue);
                                        AddPropertyToExpressionTree(ref multiSelectionExpress, propertyExpress, false);
                                        AddPropertyToExpressionTree(ref expressionTree, multiSelectionExpress, orOperator);
                                        break;
                                    default:
                                        break;
                                }
                                continue;
                        }
                        // Data types without a case above, such as text, are handled here
                        // according to SearchType. Search types other than Contains and
                        // ExactPhrase add nothing.
                        switch (searchField.SearchType)
                        {
                            case SearchData.XMLSearchRangeType.Contains:
                                // Contains appends a trailing "*" when the value has none and
                                // writes it back to the request field, so " blue " becomes
                                // "blue*", matched as free text. ExactPhrase uses an equality test
                                // instead.
                                if (!searchField.Value.Contains("*"))
                                {
                                    searchField.Value = searchField.Value.Trim() + "*";
                                }
                                propertyExpress = new Expressions.KeywordExpression(SearchSmartFormProperty.GetStringProperty(searchField.XPath), searchField.Value, KeywordMode.FreeText);
                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                break;
                            case SearchData.XMLSearchRangeType.ExactPhrase:
                                propertyExpress = new Expressions.EqualsExpression(SearchSmartFormProperty.GetStringProperty(searchField.XPath), searchField.Value);
                                AddPropertyToExpressionTree(ref expressionTree, propertyExpress, orOperator);
                                break;
                            default:
                                break;
                        }
                    }
                }
            }
            return expressionTree;
        }

        /// <summary>
        /// AddPropertyToExpressionTree generates an expression tree for the fields in the advanced smart form search.
        /// </summary>        
        /// <param name="criteria">Advanced Search Criteria.</param>
        /// <param name="right">The right subtree.</param>
        /// <param name="OrOperator">Whether the operator is and or or.</param>
        /// <returns></returns>
        public void AddPropertyToExpressionTree(AdvancedSearchCriteria criteria, Expressions.Expression right, bool OrOperator)
        {
            // Uses the same joining rule as the ref overload, applied to criteria.ExpressionTree.
            // A null right side leaves the tree unchanged, a null tree takes right as it is, and
            // otherwise the tree becomes tree | right or tree & right. Repeated calls nest to the
            // left, so adding B and then C to A with OR gives (A | B) | C.
            Expressions.Expression rootExpression = criteria.ExpressionTree;
            if (right == null)
                return;

            if (rootExpression == null)
            {
                rootExpression = right;
            }
            else
            {
                if (OrOperator)
                {
                    rootExpression = rootExpression | right;
                }
                else
                {
                    rootExpression = rootExpression & right;
                }
            }
            criteria.ExpressionTree = rootExpression;
        }

        /// <summary>
        /// AddPropertyToExpressionTree generates an expression tree for the fields in the advanced smart form search.
        /// </summary>        
        /// <param name="left">The left subtree of the OR or AND.</param>
        /// <param name="right">The right subtree.</param>
        /// <param name="OrOperator">Whether the operator is and or or.</param>
        /// <returns></returns>
        public void AddPropertyToExpressionTree(ref Expressions.Expression left, Expressions.Expression right, bool OrOperator)
        {
            // Joins right onto left in place. Callers build whole trees by calling this
            // repeatedly, relying on null right sides being ignored and on the first non-null
            // piece becoming the root. A false OrOperator ANDs, so adding X to A gives A & X.
            if (right == null)
                return;

            if (left == null)
            {
                left = right;
            }
            else
            {
                if (OrOperator)
                {
                    left = left | right;
                }
                else
                {
                    left = left & right;
                }
            }
        }

        /// <summary>
		/// MakeXsltTransform
		/// </summary>
		private string MakeXsltTransform(string package_xslt, string xsltName)
		{
			// Loads the stylesheet from the given file path on every call, parses the input string
			// as XML and returns the transformed text. Load, parse and transform errors propagate
			// to the caller.
			string result = string.Empty;
			// Create the XslTransform and load the stylesheet.
			System.Xml.Xsl.XslCompiledTransform xslt = new System.Xml.Xsl.XslCompiledTransform();
			xslt.Load(xsltName);

			// Load the XML file to transforms.
			using (var sr = new System.IO.StringReader(package_xslt))
			{
				System.Xml.XPath.XPathDocument myXPathDoc = new System.Xml.XPath.XPathDocument(sr);

				//write out
				using (var sw = new System.IO.StringWriter())
				{
					using (System.Xml.XmlWriter writer = new System.Xml.XmlTextWriter(sw))
					{
						xslt.Transform(myXPathDoc, null, writer);
						result = sw.GetStringBuilder().ToString();
					}
				}
			}
			return result;
		}

        /// <summary>
        /// MakeDataTable
        /// </summary>
        /// <param name="searchType"></param>
        /// <returns></returns>
		public DataTable MakeDataTable(SearchData.SearchForType searchType)
        {
            // Creates an empty table named IXResults with one column per entry of GetColumnList.
            // Numeric and date columns get typed defaults, so a cell the converter never fills
            // reads 0 or the default date rather than DBNull.
            string columnName = string.Empty;
			// One UtcNow value is taken per call and used as the default for every date column of
			// the table.
			DateTime dtDefault = DateTime.UtcNow;
            int intDefault = 0;
            long longDefault = 0;
            double doubleDefault = (double)0;
			DataTable table = new DataTable();
            table.TableName = "IXResults";
            List<string> values = GetColumnList(searchType);
            foreach (string val in values)
            {
				columnName = val.Trim();
                // Columns.Add with only a name creates a string column. The switch below retypes
                // the known numeric and date columns before any row exists; all other columns stay
                // strings.
                table.Columns.Add(columnName);
                switch (columnName)
                {
                    case "HitCount":
                    case "Rank":
					case "CMSSize":
					case "ContentLanguage":
					case "ContentType":
						table.Columns[columnName].DataType = intDefault.GetType();
						table.Columns[columnName].DefaultValue = intDefault;
                        break;
                    case "ContentID64":
                    case "FolderID64":
						table.Columns[columnName].DataType = longDefault.GetType();
						table.Columns[columnName].DefaultValue = longDefault;
                        break;
                    case "MapLatitude":
                    case "MapLongitude":
						table.Columns[columnName].DataType = doubleDefault.GetType();
						table.Columns[columnName].DefaultValue = doubleDefault;
                        break;
                    case "DateCreated":
                    case "DateModified":
					case "MapDate":
						table.Columns[columnName].DataType = dtDefault.GetType();
						table.Columns[columnName].DefaultValue = dtDefault;
                        break;
                }
            }
            return table;
        }

        /// <summary>
        /// Converts a list of suggested results to a DataTable Object to be processed and rendered by dashboard controls.
        /// </summary>
        /// <param name="suggestedResultsInput">List of SuggestedResultData objects to be converted.</param>
        /// <returns>Converted DataTable with suggested results.</returns>
        public DataTable ConvertSuggestResultsDataTable(List<SuggestedResultData> suggestedResultsInput)
        {
            //Create the default layout to match the expectations of the DataTable.
            DataTable resultsDataTable = MakeSuggestedResultsTable();
            // A null list gives an empty table that still has the Teaser, Title and Href columns.
            if (suggestedResultsInput != null)
            {
                //Build the rows and add them to the table.
                foreach (SuggestedResultData suggestion in suggestedResultsInput)
                {
                    // Description fills Teaser, Url fills Href, and Title keeps its own name.
                    DataRow row = resultsDataTable.NewRow();
                    row["Teaser"] = suggestion.Description;
                    row["Title"] = suggestion.Title;
                    row["Href"] = suggestion.Url;
                    resultsDataTable.Rows.Add(row);
                }
            }
            return resultsDataTable;
        }

        /// <summary>
        /// Generates empty DataTable to be converted into suggested results conversion.
        /// </summary>
        /// <returns></returns>
        private DataTable MakeSuggestedResultsTable()
        {
            return new DataTable()
                {
                    Columns =
                        {
                            {"Teaser", typeof(string)},
                            {"Title", typeof(string)},
                            {"Href", typeof(string)}
                        }
                };
        }

        /// <summary>
        /// Gets the related search server property for a given column name.
        /// </summary>
        /// <param name="columnName">The column to retrieve the search server property name for.</param>
        /// <param name="searchType">The search type.</param>
        /// <returns>PropertyExpression corresponding to the column name.</returns>
        public Expressions.PropertyExpression GetSearchServerProperty(string columnName, SearchData.SearchForType searchType)
        {
            // Looks up the property for a column by lowercased name in the map for the search
            // type. Map uses MapSearchPropertyMap and User uses only UserSearchPropertyMap, so
            // group-only names return null here. An unknown name or type also returns null.
            Expressions.PropertyExpression searchProperty = null;
            switch (searchType)
            {
                case SearchData.SearchForType.Content:
                case SearchData.SearchForType.Taxonomy:
                case SearchData.SearchForType.Tags:
                case SearchData.SearchForType.PageBuilder:
                    if (PropertyMappings.ContentSearchPropertyMap.ContainsKey(columnName.ToLower()))
                    {
                        searchProperty = PropertyMappings.ContentSearchPropertyMap[columnName.ToLower()];
                    }
                    break;
                case SearchData.SearchForType.ECom:
                    if (PropertyMappings.ProductSearchPropertyMap.ContainsKey(columnName.ToLower()))
                    {
                        searchProperty = PropertyMappings.ProductSearchPropertyMap[columnName.ToLower()];
                    }
                    break;
                case SearchData.SearchForType.Map:
                    if(PropertyMappings.MapSearchPropertyMap.ContainsKey(columnName.ToLower()))
                    {
                        searchProperty = PropertyMappings.MapSearchPropertyMap[columnName.ToLower()];
                    }
                    break;
                case SearchData.SearchForType.User:
                    if (PropertyMappings.UserSearchPropertyMap.ContainsKey(columnName.ToLower()))
                    {
                        searchProperty = PropertyMappings.UserSearchPropertyMap[columnName.ToLower()];
                    }
                    break;
                default:
                    searchProperty = null;
                    break;
            }
            return searchProperty;
        }

        /// <summary>
        /// Converts a search response object to a data table.
        /// </summary>
        /// <param name="results">The search response object returned by the provider.</param>
        /// <param name="searchType">The search type.</param>
        /// <returns>The converted search DataTable.</returns>
        public DataTable ConvertDataTable(SearchResponseData results, SearchData.SearchForType searchType)
        {
            // Returns null, not an empty table, when Results is null. Otherwise each result
            // becomes one row, and each column is filled from the property its name maps to. A
            // column with no mapped, present, non-null property keeps the table default.
            DataTable table = null;
            if (results.Results != null)
            {
                table = MakeDataTable(searchType);
                foreach (SearchResultData result in results.Results)
                {
					DataRow row = table.NewRow();
					// User results derive ExpiryType from ContentType: 201 gives 1 and selects the
					// user map, 202 gives 0 and selects the group map. Any other content type
					// throws outside the per-column try, so the whole conversion fails.
					if (searchType == SearchData.SearchForType.User)
					{
                        if(System.Convert.ToInt32(result[SearchContentProperty.ContentType.Name.ToLower()]) == 201)
                            row["ExpiryType"]=1;
                        else if (System.Convert.ToInt32(result[SearchContentProperty.ContentType.Name.ToLower()]) == 202)
                            row["ExpiryType"]=0;
                        else
                            throw new Exception(SearchContentProperty.ContentType.Name + " for user search returned a non-user/group");
					}

					foreach (DataColumn column in table.Columns)
					{
						string propertyName = "";
                        if (searchType == SearchData.SearchForType.User)
                        {
                            // ExpiryType was set above and is not read from the result. The
                            // ContentType column reads the content type property for both user and
                            // group rows.
                            if (column.ColumnName.ToLower() == "expirytype")
                                continue;

                            // Rows for users (1) read from the user map and rows for groups (0)
                            // from the group map. The final branch throws if ExpiryType holds any
                            // other value.
                            if (System.Convert.ToInt32(row["ExpiryType"]) == 1)
                            {
                                if (column.ColumnName.ToLower() == "contenttype")
                                    propertyName = SearchContentProperty.ContentType.Name.ToLower();
                                else if (PropertyMappings.UserSearchPropertyMap.ContainsKey(column.ColumnName.ToLower()))
                                {
                                    var srchPro = PropertyMappings.UserSearchPropertyMap[column.ColumnName.ToLower()];
                                    if(srchPro!=null)
                                        propertyName = srchPro.Name;
                                }
                            }
                            else if (System.Convert.ToInt32(row["ExpiryType"]) == 0)
                            {
                                if (column.ColumnName.ToLower() == "contenttype")
                                    propertyName = SearchContentProperty.ContentType.Name.ToLower();
                                else if (PropertyMappings.GroupSearchPropertyMap.ContainsKey(column.ColumnName.ToLower()))
                                {
                                    var srchPro = PropertyMappings.GroupSearchPropertyMap[column.ColumnName.ToLower()];
                                    if (srchPro!=null)
                                        propertyName =srchPro.Name;
                                }
                            }
                            else
                                throw new Exception("Invalid ExpiryType");
                        }
                        else
                        {
                            // For searches other than User, the column is mapped through
                            // GetSearchServerProperty for the search type.
                            Expressions.PropertyExpression prop = GetSearchServerProperty(column.ColumnName.ToLower(), searchType);
                            if (prop != null)
                            {
                                propertyName = prop.Name;
                            }
                        }
						try
						{
							// Any error while filling one column, such as a value the typed column
							// cannot hold, is swallowed, so the rest of the row still fills.
							if (propertyName.Length > 0 && result.HasProperty(propertyName) && !result.IsNull(propertyName))
							{
								// Multi-valued string properties are joined with commas, so
								// ["a","b"] becomes "a,b".
								if (result[propertyName] is string[] && (result[propertyName] as string[]).Length > 0)
								{
									row[column] = string.Join(",", result[propertyName] as string[]);
								}
								else if (propertyName.ToLower() == SearchContentProperty.DateModified.Name.ToLower() || propertyName.ToLower() == SearchContentProperty.DateCreated.Name.ToLower())
								{
									// Created and modified dates arrive as numbers and are read as
									// Windows file times by DateTime.FromFileTime, which gives
									// local time. A value that does not parse as long leaves the
									// column default.
									long recorded;
									if (Int64.TryParse(result[propertyName].ToString(), out recorded))
									{
										row[column] = DateTime.FromFileTime(recorded);
									}
								}
								else
								{
									row[column] = result[propertyName];
								}
								// check for SearchContentProperty.Description
								if (propertyName.ToLower() == SearchContentProperty.Description.Name.ToLower())
								{
									row[column] = Utils.StripEncodedTeaserCharacters(row[column].ToString());
								}
								// check for SearchContentProperty.Description
								if (propertyName.ToLower() == SearchContentProperty.Description.Name.ToLower())
								{
									row[column] = Utils.StripHtmlTags(row[column].ToString());
								}
							}
						}
						catch
						{
						}
					}
                    // Every result adds a row, even when no column could be filled.
                    table.Rows.Add(row);
                }
            }
            return table;
        }

        /// <summary>
        /// Gets the sorting order for the search result.
        /// </summary>
        /// <param name="customOrderBy">Name of the metadata that the results need to be sorted by.</param>
        /// <param name="orderBy">The order by.</param>
        /// <param name="orderDirection">The order direction.</param>
        /// <param name="searchType">The search for type.</param>
        /// <returns>List of order data.</returns>
        private List<OrderData> GetSortOrder(string customOrderBy, SearchData.WebSearchOrder orderBy, string orderDirection, SearchData.SearchForType searchType)
        {
            // Builds a one-entry sort list for web searches. Without a custom order, the OrderBy
            // enum is mapped through OrderMap. A custom name is looked up in the product map for
            // ECom, in the user and then group maps for User, and in the content map otherwise,
            // falling back to GetCustomPropertyExpression.
            OrderData order = null;
            if (string.IsNullOrEmpty(customOrderBy))
            {
                order = new OrderData(PropertyMappings.OrderMap[orderBy], OrderDirection.Descending);
            }
            else
            {
                string metaname = customOrderBy;
                switch (searchType)
                {
                    case SearchData.SearchForType.ECom:
                        if (PropertyMappings.ProductSearchPropertyMap.ContainsKey(metaname.ToLower()))
                        {
                            Expressions.PropertyExpression prop = PropertyMappings.ProductSearchPropertyMap[metaname.ToLower()];
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        else
                        {
                            Expressions.PropertyExpression prop = GetCustomPropertyExpression(metaname);
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        break;
                    case SearchData.SearchForType.User:
                        order = new OrderData(PropertyMappings.OrderMap[orderBy], OrderDirection.Descending);
                        if (PropertyMappings.UserSearchPropertyMap.ContainsKey(metaname.ToLower()))
                        {
                            Expressions.PropertyExpression prop = PropertyMappings.UserSearchPropertyMap[metaname.ToLower()];
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        else if (PropertyMappings.UserSearchPropertyMap.ContainsKey(metaname.ToLower()))
                        {
                            Expressions.PropertyExpression prop = PropertyMappings.UserSearchPropertyMap[metaname.ToLower()];
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        else if (PropertyMappings.GroupSearchPropertyMap.ContainsKey(metaname.ToLower()))
                        {
                            Expressions.PropertyExpression prop = PropertyMappings.GroupSearchPropertyMap[metaname.ToLower()];
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        else
                        {
                            Expressions.PropertyExpression prop = GetCustomPropertyExpression(metaname);
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        break;
                    default:
                        if (PropertyMappings.ContentSearchPropertyMap.ContainsKey(metaname.ToLower()))
                        {
                            Expressions.PropertyExpression prop = PropertyMappings.ContentSearchPropertyMap[metaname.ToLower()];
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        else
                        {
                            Expressions.PropertyExpression prop = GetCustomPropertyExpression(metaname);
                            order = new OrderData(prop, OrderDirection.Descending);
                        }
                        break;
                }
            }
            if (order != null)
            {
                // Only "ascending" or "asc" in any case selects ascending. Any other text,
                // including an empty string, keeps descending.
                if (orderDirection.ToLower() == "ascending" || orderDirection.ToLower() == "asc")
                {
                    order.Direction = OrderDirection.Ascending;
                }
            }
            return new List<OrderData>(new OrderData[] { order });
        }

        /// <summary>
        /// Gets a property for the specified data.
        /// </summary>
        /// <param name="metaname">The metadata name to get the property for.</param>
        /// <returns>Search server property to use in search criteria.</returns>
        private Expressions.PropertyExpression GetCustomPropertyExpression(string metaname)
        {
            // Reads meta_name_title for the name from metadata_type through a parameterised query
            // and maps it to a property kind. Number, integer, long, short, byte, boolean and date
            // become integer properties; double and float become decimal; everything else becomes
            // string. A missing row or empty title leaves prop null, and the finally block then
            // substitutes Rank, so an unknown name sorts by Rank.
            Expressions.PropertyExpression prop = null;
            string type = "";
            var factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            var db = factory.CreateDefault();
            string sql = @"SELECT meta_name_title FROM metadata_type WHERE meta_name = @meta_name";
            try
            {
                var cmd = db.GetSqlStringCommand(sql);
                db.AddInParameter(cmd, "meta_name", DbType.String, metaname);
                object objType = db.ExecuteScalar(cmd);
                if (objType != null)
                {
                    type = objType.ToString();
                }
                if (type.Length > 0)
                {
                    // The switch compares the lowercased title, so a title of "Double" picks a
                    // decimal property.
                    switch (type.ToLower())
                    {
                        case "number":
                        case SmartFormTypeInt:
                        case "long":
                        case "short":
                        case "byte":
                        case "boolean":
                        case SmartFormTypeDate:
                            prop = SearchMetadataProperty.GetIntegerProperty(metaname);
                            break;
                        case "double":
                        case "float":
                            prop = SearchMetadataProperty.GetDecimalProperty(metaname);
                            break;
                        case SmartFormTypeText:
                        case "select":
                        case "select1":
                        default:
                            prop = SearchMetadataProperty.GetStringProperty(metaname);
                            break;
                    }
                }
            }
            catch (Exception ex)
            {
                Provider.logWarningEvent("Exception in GetCustomPropertyExpression for metaname = " + metaname + " " + ex.Message);
                // On a query failure the warning is logged and Rank is returned.
                return SearchContentProperty.Rank;
            }
            finally
            {
                if (prop == null)
                {
                    prop = SearchContentProperty.Rank;
                }
            }
            return prop;
        }
        #endregion

        #region General Mojo Helpers and Overloads

        /// <summary>
        /// Gets the search terms that should be searched on.
        /// </summary>
        /// <param name="input">Input phrase to parse terms from.</param>
        /// <returns>List of words to search on.</returns>
        public static string[] GetQueryWords(string input)
        {
            // Splits only on the space character and drops empty entries, so "  red   car " gives
            // ["red", "car"]. Tabs and other whitespace stay inside words.
            string[] words = input.Split(new string[] { " " }, StringSplitOptions.RemoveEmptyEntries);
            return words;
        }

        /// <summary>
        /// Escapes characters that have a special meaning in the query language.
        /// </summary>
        /// <param name="input">Input to be escaped.</param>
        /// <returns>Escaped strings.</returns>
        public static string Escape(string input)
        {
            // Only apostrophes are removed: "don't stop" becomes "dont stop". All other characters
            // pass through unchanged.
            return input.Replace("'", string.Empty);
        }

        /// <summary>
        /// Gets the advanced search query to be used for a given input.
        /// </summary>
        /// <param name="withAllWords">All words to include.</param>
        /// <param name="withoutWords">Words to exclude.</param>
        /// <param name="withAnyWord">Any word to include.</param>
        /// <param name="exactPhrase">The exact phrase to include.</param>
        /// <returns>String search query.</returns>
        public string GetAdvancedQuery(string withAllWords, string withoutWords, string withAnyWord, string exactPhrase)
        {
            // Builds the query from four optional parts in a fixed order, joined by spaces: the
            // all-words as given, the any-words as an OR group in parentheses, the exact phrase
            // trimmed and quoted, and the excluded words each prefixed with "-". For "red car",
            // "old used", "blue green" and " big truck " the result is red car (blue OR green)
            // "big truck" -old -used. Empty inputs are left out, and if all are empty the result
            // is an empty string.
            List<string> filterProperty = new List<string>();
            if (!string.IsNullOrEmpty(withAllWords))
            {
                filterProperty.Add(string.Join(" ", GetQueryWords(Escape(withAllWords))));
            }
            if (!string.IsNullOrEmpty(withAnyWord))
            {
                filterProperty.Add(string.Format("({0})", string.Join(" OR ", GetQueryWords(Escape(withAnyWord)))));
            }
            if (!string.IsNullOrEmpty(exactPhrase))
            {
                filterProperty.Add(string.Format("\"{0}\"", Escape(exactPhrase.Trim())));
            }
            if (!string.IsNullOrEmpty(withoutWords))
            {
                filterProperty.Add(string.Format("-{0}", string.Join(" -", GetQueryWords(Escape(withoutWords)))));
            }
            return string.Join(" ", filterProperty);
        }
        #endregion
    }
}
