using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Jallavik.Cms.Common;
using System.Runtime.Serialization;
using System.Data.Common;
using System.Data;

namespace Jallavik.Cms
{
    #region EventTaxonomyFilterGroup

    /// <summary>
    /// The EventTaxonomyFilterGroup handles the grouping of the EventTaxonomyFilters
    /// </summary>
    [Serializable]
    public class EventTaxonomyFilterGroup : CriteriaFilterGroup<EventTaxonomyProperty>
    {
        /// <summary>
        /// Path filters use EqualTo unless an operator is passed.
        /// </summary>
        public EventTaxonomyFilter AddFilter(string path, bool recursive)
        {
            return this.AddFilter(path, recursive, CriteriaFilterOperator.EqualTo);
        }

        public EventTaxonomyFilter AddFilter(string path, bool recursive, CriteriaFilterOperator filterOperator)
        {
            // Field is fixed to Path, so Value is expected to hold a taxonomy path string.
            EventTaxonomyFilter filter = new EventTaxonomyFilter() { Field = EventTaxonomyProperty.Path, Operator = filterOperator, Value = path, Recursive = recursive };

            this.Filters.Add(filter);

            return filter;
        }

        public EventTaxonomyFilter AddFilter(long id, bool recursive)
        {
            return this.AddFilter(id, recursive, CriteriaFilterOperator.EqualTo);
        }

        public EventTaxonomyFilter AddFilter(long id, bool recursive, CriteriaFilterOperator filterOperator)
        {
            // Field is fixed to Id, so Value is expected to hold the numeric taxonomy id.
            EventTaxonomyFilter filter = new EventTaxonomyFilter() { Field = EventTaxonomyProperty.Id, Operator = filterOperator, Value = id, Recursive = recursive };

            this.Filters.Add(filter);

            return filter;
        }

        /// <summary>
        /// This overload never sets Recursive, so the filter always matches only the exact
        /// taxonomy, not its children.
        /// </summary>
        public EventTaxonomyFilter AddFilter(EventTaxonomyProperty field, CriteriaFilterOperator filterOperator, object value)
        {
            EventTaxonomyFilter filter = new EventTaxonomyFilter() { Field = field, Operator = filterOperator, Value = value };

            this.Filters.Add(filter);

            return filter;
        }
    }
    #endregion EventTaxonomyFilterGroup

    #region EventTaxonomyFilter

    /// <summary>
    /// An Event TaxonomyFilter
    /// </summary>
    [Serializable]
    public class EventTaxonomyFilter : CriteriaFilter<EventTaxonomyProperty>
    {
        /// <summary>
        /// When true, the filter matches items in the given taxonomy or any of its descendants.
        /// </summary>
        public bool Recursive { get; set;}

        /// <summary>
        /// Wraps the base condition in a subquery, so the whole filter becomes "EventId IN (select
        /// taxonomy_item_id from view where ...)".
        /// </summary>
        public override void GenerateSql(StringBuilder whereGroupBuilder, DbCommand command, string columnName)
        {
            string viewName = "cms_taxonomyitemlistview";
            // The recursive view is queried against the ancestor columns, so a match on a parent
            // id or path also brings in the items of every child taxonomy.
            if(Recursive) {
                viewName = "cms_taxonomyitemrecursivelistview";

                // Only the two mapped column names are renamed; any other column is passed through
                // unchanged to the recursive view.
                if (columnName == "taxonomy_id") { 
                    columnName = "parent_taxonomy_id";
                }

                if (columnName == "taxonomy_path") { 
                    columnName = "parent_taxonomy_path";
                }

                
            }
            whereGroupBuilder.AppendFormat("EventId IN (select taxonomy_item_id from {0} where \r\n", viewName);
            base.GenerateSql(whereGroupBuilder, command, columnName);

            // Closes the subquery opened above; the base output must not leave an open parenthesis
            // of its own.
            whereGroupBuilder.Append(")");
        }
    }
    #endregion EventTaxonomyFilter

    #region EventTaxonomyCriteria

    /// <summary>
    /// A collection of EventTaxonomyFilterGroups for searching Events by taxonomy
    /// </summary>
    [Serializable]
    [DataContract]
    public class EventTaxonomyCriteria : WebEventCriteria
    {
        /// <summary>
        /// The default Constructor.  This initializes an empty list of taxonomy filter groups.
        /// </summary>
        public EventTaxonomyCriteria()
        {
            // The list is never null after construction, so AddFilter and GenerateSql can use it
            // directly.
            this.TaxonomyGroupFilters = new List<EventTaxonomyFilterGroup>();
        }

        /// <summary>
        /// Creates a new EventTaxonomyCriteria with the Orderfield and direction specified.
        /// </summary>
        /// <param name="orderByField">The order by field.</param>
        /// <param name="orderByDirection">The order by direction.</param>
        public EventTaxonomyCriteria(EventProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
            
            this.TaxonomyGroupFilters = new List<EventTaxonomyFilterGroup>();
        }

        /// <summary>
        /// Serialized with the criteria so the taxonomy filters survive a data-contract round trip.
        /// </summary>
        [DataMember]
        public List<EventTaxonomyFilterGroup> TaxonomyGroupFilters { get; set; }



        #region Adding Event Taxonomy Filters

        /// <summary>
        /// Creates an Event TaxonomyFilter with the path and whether to include the children.  
        /// Uses Equal To for the filter operator
        /// </summary>
        /// <param name="taxonomyPath">The taxonomy path.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns></returns>
        public EventTaxonomyFilterGroup AddFilter(String taxonomyPath, bool recursive = false)
        {
            // Each call makes a new group holding a single filter, so repeated calls are combined
            // by this criteria's Condition rather than by a group's own condition.
            EventTaxonomyFilterGroup filterGroup = new EventTaxonomyFilterGroup();
            filterGroup.AddFilter(taxonomyPath, recursive, CriteriaFilterOperator.EqualTo);

            this.TaxonomyGroupFilters.Add(filterGroup);
            return filterGroup;
      }

        /// <summary>
        /// Creates an Event TaxonomyFilter with the taxonomyId and whether to include the children.  
        /// Uses Equal To for the filter operator
        /// </summary>
        /// <param name="taxonomyId">The taxonomy id.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns></returns>
        public EventTaxonomyFilterGroup AddFilter(long taxonomyId, bool recursive = false)
        {

            EventTaxonomyFilterGroup filterGroup = new EventTaxonomyFilterGroup();
            filterGroup.AddFilter(taxonomyId, recursive, CriteriaFilterOperator.EqualTo);

            this.TaxonomyGroupFilters.Add(filterGroup);
            return filterGroup;
        }

        /// <summary>
        /// Creates an Event TaxonomyFilter based on the field name, the filter operator, the value and whether to include the Children
        /// </summary>
        /// <param name="taxonomyProperty">The taxonomy property to search on.</param>
        /// <param name="filterOperator">The filter operator to use.</param>
        /// <param name="value">The value to search in.</param>
        /// <param name="recursive">if set to <c>true</c> [recursive].</param>
        /// <returns></returns>
        public EventTaxonomyFilterGroup AddFilter(EventTaxonomyProperty taxonomyProperty, CriteriaFilterOperator filterOperator, object value, bool recursive = false)
        {
            // Unlike the group overloads, this one does pass Recursive through.
            EventTaxonomyFilter filter = new EventTaxonomyFilter() { Field = taxonomyProperty, Operator = filterOperator, Value = value , Recursive = recursive};
            EventTaxonomyFilterGroup filterGroup = new EventTaxonomyFilterGroup();
            filterGroup.Filters.Add(filter);
            this.TaxonomyGroupFilters.Add(filterGroup);
            return filterGroup;
        }
        #endregion Adding Event Taxonomy Filters

        #region Property
        /// <summary>
        /// Gets the mapping of taxonomy properties to column names
        /// </summary>
        private Dictionary<EventTaxonomyProperty, string> TaxonomyColumnMap
        {
            get
            {
                // Built lazily on first use and then reused for every group of this instance.
                if (_taxColumnMap == null)
                {
                    _taxColumnMap = new Dictionary<EventTaxonomyProperty, string>()
                    {
                        {EventTaxonomyProperty.Id, "taxonomy_id"},
                        {EventTaxonomyProperty.Path, "taxonomy_path" }
                    };
                                }

                return _taxColumnMap;
            }
        }

        private Dictionary<EventTaxonomyProperty, string> _taxColumnMap;
        #endregion Property

        /// <summary>
        /// Generates the additional command parameters.
        /// </summary>
        /// <param name="command">The command.</param>
        protected override void GenerateAdditionalCommandParameters(DbCommand command)
        {
            foreach (EventTaxonomyFilterGroup group in this.TaxonomyGroupFilters)
            {
                group.GenerateCommandParameters(command, this.TaxonomyColumnMap);
            }
        }

        /// <summary>
        /// Generates the SQL.
        /// </summary>
        /// <param name="command">The command.</param>
        /// <param name="columnMap">The column map.</param>
        /// <param name="whereClause">The where clause.</param>
        /// <param name="orderByClause">The order by clause.</param>
        public override void GenerateSql(DbCommand command, Dictionary<EventProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            // The base clause comes first; the taxonomy conditions are appended after it.
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);

            if (this.TaxonomyGroupFilters.Any())
            {
                StringBuilder taxTextWhereBuilder = new StringBuilder();

                foreach (EventTaxonomyFilterGroup filter in this.TaxonomyGroupFilters)
                {
                    // Empty groups get no parentheses or joining operator, but their GenerateSql
                    // output is still appended.
                    if (filter.Filters.Count > 0)
                    {
                        if (taxTextWhereBuilder.Length > 0)
                        {
                            // Only Or joins with OR; every other Condition value joins with AND.
                            if (this.Condition == LogicalOperation.Or)
                            {
                                taxTextWhereBuilder.Append("OR (");
                            }
                            else
                            {
                                taxTextWhereBuilder.Append("AND (");
                            }
                        }
                        else
                        {
                            taxTextWhereBuilder.Append("(");
                        }
                    }
                    // Each group creates its parameters on the command while its SQL text is
                    // built, so the command and text stay in step.
                    taxTextWhereBuilder.Append(filter.GenerateSql(command, this.TaxonomyColumnMap));

                    if (filter.Filters.Count > 0)
                    {
                        taxTextWhereBuilder.AppendLine(")");
                    }
                }

                string taxonomySql = taxTextWhereBuilder.ToString();
                // The joining operator is only added when the base and the groups both produced a
                // clause, so neither side is left with a dangling AND or OR.
                if (!string.IsNullOrEmpty(whereClause) && taxonomySql.Length > 0)
                {
                    // Here only And joins with AND and every other value joins with OR, the
                    // reverse of the default used between groups above.
                    if (this.Condition == LogicalOperation.And)
                    {
                        whereClause += " AND "; 
                    }
                    else
                    {
                        whereClause += " OR ";
                    }
                }

                whereClause += taxonomySql;
            }
        }

        /// <summary>
        /// The key lists every group and filter before the base key, so two criteria differing only
        /// in taxonomy filters get different keys. Recursive is part of the key, so a recursive
        /// and a non-recursive filter on the same value produce different keys.
        /// </summary>
        public override string ToCacheKey()
        {
            var keyBuilder = new StringBuilder();
            this.TaxonomyGroupFilters.ForEach(group =>
            {
                keyBuilder.Append(Condition + "(");
                group.Filters.ForEach(filter =>
                {
                    // Example: an Or group with a non-recursive EqualTo filter on Id 12 yields "Or" + "Id" +
                    // "EqualTo" + "12" + "False" inside that group's parentheses.
                    keyBuilder.AppendFormat("{0}{1}{2}{3}{4}", group.Condition, filter.Field, filter.Operator, filter.Value, filter is EventTaxonomyFilter && ((EventTaxonomyFilter)filter).Recursive);
                });
                keyBuilder.Append(")");
            });
            keyBuilder.Append(base.ToCacheKey());
            return keyBuilder.ToString();
        }
    }
    #endregion EventTaxonomyCriteria
}
