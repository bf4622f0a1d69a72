/*
 * Describes search requests as plain objects for a search backend to read: filters made of a
 * field, an operator and a value; nested filter groups joined by a LogicalOperation; and paging,
 * sort order, scope and the properties to return. SearchCriteria keeps one internal filter group.
 * That group is both the target of AddFilter and AddFilterGroup and the only entry in the list
 * GetFilters returns, so every added filter or group is nested under it. The Condition setter
 * copies its value onto that group. Each concrete criteria class takes its default return
 * properties from SearchPropertyMapper, and GetReturnProperties appends the caller-added names to
 * them.
 */
namespace Jallavik.Cms.Framework.Search
{
    using System.Collections.Generic;
    using System;
    using Jallavik.Cms.Framework.Search;

    /// <summary>
    /// A single filter with a field name, an operator and a typed value. V is the value's type, so
    /// one filter can hold a string and another a number.
    /// </summary>
    [Serializable]
    public class SearchCriteriaFilter<V> : ISearchCriteriaFilter
    {
        #region ISearchCriteriaFilter Members

        private string _field;
        private SearchCriteriaFilterOperator _operator;
        private V _value;

        public string Field
        {
            get
            {
                return this._field;
            }
            set
            {
                this._field = value;
            }
        }

        public SearchCriteriaFilterOperator Operator
        {
            get
            {
                return this._operator;
            }
            set
            {
                this._operator = value;
            }
        }

        public V Value
        {
            get
            {
                return this._value;
            }
            set
            {
                this._value = value;
            }
        }
        #endregion

        #region vars
        public SearchCriteriaFilter()
        {
        }

        public SearchCriteriaFilter(string field, SearchCriteriaFilterOperator filterOperator, V value)
        {
            this.Field = field;
            this.Operator = filterOperator;
            this.Value = value;
        }

        /// <summary>
        ///     Returns a copy of this filter.
        /// </summary>
        public SearchCriteriaFilter<V> ToNameValue()
        {
            // Field goes through ToString, so a null Field throws NullReferenceException. A
            // reference-type Value is shared with the original rather than copied.
            return new SearchCriteriaFilter<V>()
            {
                Field = this.Field.ToString(),
                Operator = this.Operator,
                Value = this.Value
            };
        }
        #endregion
    }

    /// <summary>
    /// Composite filter. Filters can hold single filters and other groups, because both implement
    /// ISearchCriteriaFilter; Condition holds the group's LogicalOperation.
    /// </summary>
    [Serializable]
    public class SearchCriteriaFilterGroup : ISearchCriteriaFilter
    {
        #region ISearchCriteriaFilter Members

        public List<ISearchCriteriaFilter> Filters
        {
            get
            {
                return this._filters;
            }
        }
        private List<ISearchCriteriaFilter> _filters = new List<ISearchCriteriaFilter>();

        public LogicalOperation Condition
        {
            get;
            set;
        }
        #endregion

        #region vars
        public SearchCriteriaFilterGroup()
        {
        }

        /// <summary>
        /// Returns the filter it was given, so a caller can add a nested group and then keep
        /// filling it.
        /// </summary>
        public ISearchCriteriaFilter AddFilter(ISearchCriteriaFilter theFilter)
        {
            this._filters.Add(theFilter);
            return theFilter;
        }
        #endregion
    }

    /// <summary>
    /// Strongly typed names for the Fields that can be filtered against.
    /// </summary>
    public static class SearchCriteriaContentFields
    {
        /// <summary>
        /// Each property returns a fixed lowercase field name, for use as
        /// SearchCriteriaFilter.Field.
        /// </summary>
        public static string Title
        {
            get
            {
                return "title";
            }
        }
        public static string Id
        {
            get
            {
                return "contentid";
            }
        }
        public static string FolderId
        {
            get
            {
                return "folderid";
            }
        }
    }

    /// <summary>
    /// Strongly typed names for the Fields that can be filtered against.
    /// </summary>
    public static class SearchCriteriaUserFields
    {
        public static string UserName
        {
            get
            {
                return "username";
            }
        }
        public static string Id
        {
            get
            {
                return "userid";
            }
        }
    }
    /// <summary>
    /// Every method builds a new list on each call. A caller such as GetReturnProperties can
    /// therefore append to the result without changing what the next call returns.
    /// </summary>
    public class SearchPropertyMapper
    {
        public static List<string> GetUserProperties()
        {
            return new List<string> { 
                "userid",
                "username"
            };
        }

        /// <summary>
        /// Holds 18 names. GetProductProperties returns the same 18 names in the same order.
        /// </summary>
        public static List<string> GetContentProperties()
        {
            return new List<string> { 
                "HitHighlightedSummary",
                "Hithighlightedproperties",
                "Title",
                "FileName",
                "Description",
                "Size",
                "ContentID",
                "ContentLanguage",
                "FolderID",
                "QuickLink",
                "ContentType",
                "TaxonomyCategory",
                "Path",
                "DateCreated",
                "DateModified",
                "Author",
                "Rank",
                "foldername"
            };
        }

        public static List<string> GetProductProperties()
        {
            return new List<string> { 
                "HitHighlightedSummary",
                "Hithighlightedproperties",
                "Title",
                "FileName",
                "Description",
                "Size",
                "ContentID",
                "ContentLanguage",
                "FolderID",
                "QuickLink",
                "ContentType",
                "TaxonomyCategory",
                "Path",
                "DateCreated",
                "DateModified",
                "Author",
                "Rank",
                "foldername"
            };
        }

        public static List<string> GetGroupProperties()
        {
            return new List<string> { 
                "groupid",
                "groupname"
            };
        }
    }

    [Serializable]
    public abstract class SearchCriteria<T>
    {
        #region SearchCriteria
        public SearchCriteria()
        {
            // Every criteria object starts with a new PagingInfo(10, 1), empty sort and return
            // lists, and the internal group already registered in _filterGroups.
            this._pagingInfo = new PagingInfo(10, 1);
            this._sortByProperties = new Dictionary<string, OrderByDirection>();
            this._returnProperties = new List<string>();
            this._filterGroups = new List<SearchCriteriaFilterGroup>();
            this._internalfilterGroups = new SearchCriteriaFilterGroup();
            _filterGroups.Add(_internalfilterGroups);
        }

        private PagingInfo _pagingInfo;
        /// <summary>
        /// Setting Condition also sets it on the internal group, so that group, which holds every
        /// top-level filter, follows this property.
        /// </summary>
        public LogicalOperation Condition
        {
            get
            {
                return this._logicalOperation;
            }
            set
            {
                this._logicalOperation = value;
                _internalfilterGroups.Condition = value;

            }
        }
        private List<SearchCriteriaFilterGroup> _filterGroups;
        private LogicalOperation _logicalOperation;
        private SearchCriteriaFilterGroup _internalfilterGroups;
        private List<string> _returnProperties;
        private string _rawQuery = string.Empty;
        /// <summary>
        /// Defaults: duplicates trimmed, stemming off, implicit AND on, and special-term, relevant
        /// and high-confidence results all included, with scope "All Sites". This class only stores
        /// these values and returns them through its properties.
        /// </summary>
        private bool _trimDuplicates = true;
        private bool _enableStemming = false;
        private bool _enableImplicitAndBehavior = true;
        private bool _includeSpecialTermResults = true;
        private bool _includeRelevantResults = true;
        private bool _includeHighConfidenceResults = true;
        private Dictionary<string, OrderByDirection> _sortByProperties;
        private string _scope = "All Sites";

        public PagingInfo PagingInfo
        {
            get
            {
                return this._pagingInfo;
            }
            set
            {
                this._pagingInfo = value;
            }
        }

        public string Scope
        {
            get
            {
                return this._scope;
            }
            set
            {
                this._scope = value;
            }
        }

        public bool EnableStemming
        {
            get
            {
                return this._enableStemming;
            }
            set
            {
                this._enableStemming = value;
            }
        }

        public bool TrimDuplicates
        {
            get
            {
                return this._trimDuplicates;
            }
            set
            {
                this._trimDuplicates = value;
            }
        }

        public bool EnableImplicitAndBehavior
        {
            get
            {
                return this._enableImplicitAndBehavior;
            }
            set
            {
                this._enableImplicitAndBehavior = value;
            }
        }

        public bool IncludeSpecialTermResults
        {
            get
            {
                return this._includeSpecialTermResults;
            }
            set
            {
                this._includeSpecialTermResults = value;
            }
        }

        public bool IncludeRelevantResults
        {
            get
            {
                return this._includeRelevantResults;
            }
            set
            {
                this._includeRelevantResults = value;
            }
        }

        public bool IncludeHighConfidenceResults
        {
            get
            {
                return this._includeHighConfidenceResults;
            }
            set
            {
                this._includeHighConfidenceResults = value;
            }
        }

        public abstract List<string> GetDefaultReturnProperties();


        /// <summary>
        /// AddFilter and AddFilterGroup both place the item inside the internal group rather than
        /// in _filterGroups. No method here adds a second entry to that list.
        /// </summary>
        public void AddFilter(ISearchCriteriaFilter filter)
        {
            this._internalfilterGroups.AddFilter(filter);
        }

        public void AddFilterGroup(SearchCriteriaFilterGroup filterGroup)
        {
            this._internalfilterGroups.AddFilter(filterGroup);
        }

        public void AddReturnProperty(string returnProperty)
        {
            this._returnProperties.Add(returnProperty);
        }

        /// <summary>
        /// Dictionary.Add throws ArgumentException when the same property name is added twice.
        /// </summary>
        public void AddOrderByProperty(string orderByPropertyName, OrderByDirection orderByDirection)
        {
            this._sortByProperties.Add(orderByPropertyName, orderByDirection);
        }

        private string getOriginatorId()
        {
            return "myuniqueId";
        }

        /// <summary>
        /// Returns the live list, not a copy, so any change the caller makes to it alters this
        /// criteria.
        /// </summary>
        public List<SearchCriteriaFilterGroup> GetFilters()
        {
            return this._filterGroups;
        }
        public void ClearFilters()
        {
            // The internal group is emptied and kept, so later AddFilter calls still appear in
            // GetFilters.
            this._filterGroups.Clear();
            // Only the internal group's filter list is emptied, so its Condition stays as it was.
            this._internalfilterGroups.Filters.Clear();
            this._filterGroups.Add(this._internalfilterGroups);
        }

        /// <summary>
        /// Defaults come first and duplicates are kept. A content criteria after
        /// AddReturnProperty("Title") returns 19 names, with "Title" appearing twice.
        /// </summary>
        public List<string> GetReturnProperties()
        {
            List<string> output = this.GetDefaultReturnProperties();
            output.AddRange(_returnProperties);
            return output;
        }

        #endregion
    }

    /// <summary>
    /// Object that defines the criteria used to retrieve content based on
    /// the values of content properties.
    /// </summary>
    [Serializable]
    public class SearchServerContentCriteria : SearchCriteria<string>
    {
        /// <summary>
        /// Returns a new list from SearchPropertyMapper, which GetReturnProperties then extends.
        /// </summary>
        public override List<string> GetDefaultReturnProperties()
        {
            return SearchPropertyMapper.GetContentProperties();
        }
    }

    /// <summary>
    /// Object that defines the criteria used to retrieve group based on
    /// the values of group properties.
    /// </summary>
    [Serializable]
    public class SearchServerGroupCriteria : SearchCriteria<string>
    {
        public override List<string> GetDefaultReturnProperties()
        {
            return SearchPropertyMapper.GetGroupProperties();
        }
    }

    /// <summary>
    /// Object that defines the criteria used to retrieve users and usergroups based on
    /// the values of user properties.
    /// </summary>
    [Serializable]
    public class SearchServerUserCriteria : SearchCriteria<string>
    {
        public override List<string> GetDefaultReturnProperties()
        {
            return SearchPropertyMapper.GetUserProperties();
        }
    }
}
