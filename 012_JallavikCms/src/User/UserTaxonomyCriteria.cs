using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Text;
using System.Xml.Serialization;
using System.Runtime.Serialization;

namespace Jallavik.Cms.User
{
    [Serializable]
    public class UserTaxonomyFilter : CriteriaFilter<UserTaxonomyProperty>
    {
        // Unique to the UserTaxonomyFilter, this indicates whether the filter should
        //  be recursive, requiring us to query over the wider view account for that.
        public bool Recursive
        {
            get;
            set;
        }

        /// <summary>
        /// Recursive filters query the recursive view, whose parent columns hold the ancestor
        /// taxonomy, so an item under a child taxonomy still matches the parent ID or path.
        /// </summary>
        public override void GenerateSql(StringBuilder whereGroupBuilder, DbCommand command, string columnName)
        {
            string viewName = "cms_taxonomyitemlistview";
            if (Recursive)
            {
                viewName = "cms_taxonomyitemrecursivelistview";
                // Only these two column names are remapped; any other column is passed through
                // unchanged to the recursive view.
                if (columnName == "taxonomy_id")
                {
                    columnName = "parent_taxonomy_id";
                }
                if (columnName == "taxonomy_path")
                {
                    columnName = "parent_taxonomy_path";
                }
            }
            // The filter is wrapped in a subquery so each filter restricts user_id independently
            // of the others in its group.
            whereGroupBuilder.AppendFormat("user_id IN (select taxonomy_item_id from {0} where \r\n", viewName);
            base.GenerateSql(whereGroupBuilder, command, columnName);
            whereGroupBuilder.Append(")");
        }

        /// <summary>
        /// Recursive is part of the key, as it changes the view the filter reads.
        /// </summary>
        public override string ToCacheKey()
        {
            return base.ToCacheKey() + " recursive:" + this.Recursive;
        }
    }

    [Serializable]
    public class UserTaxonomyFilterGroup : CriteriaFilterGroup<UserTaxonomyProperty>
    {
        /// <summary>
        /// Defaults to an equality match on the taxonomy path.
        /// </summary>
        public UserTaxonomyFilter AddFilter(string path, bool recursive)
        {
            return AddFilter(path, recursive, CriteriaFilterOperator.EqualTo);
        }

        public UserTaxonomyFilter AddFilter(string path, bool recursive, CriteriaFilterOperator filterOperator)
        {
            UserTaxonomyFilter filter = new UserTaxonomyFilter();
            filter.Field = UserTaxonomyProperty.Path;
            filter.Operator = filterOperator;
            filter.Value = path;
            filter.Recursive = recursive;
            this.Filters.Add(filter);
            return filter;
        }
        /// <summary>
        /// Defaults to an equality match on the taxonomy ID.
        /// </summary>
        public UserTaxonomyFilter AddFilter(long id, bool recursive)
        {
            return AddFilter(id, recursive, CriteriaFilterOperator.EqualTo);
        }

        public UserTaxonomyFilter AddFilter(long id, bool recursive, CriteriaFilterOperator filterOperator)
        {
            UserTaxonomyFilter filter = new UserTaxonomyFilter();
            filter.Field = UserTaxonomyProperty.Id;
            filter.Operator = filterOperator;
            filter.Value = id;
            filter.Recursive = recursive;
            this.Filters.Add(filter);
            return filter;
        }
    }

    /// <summary>
    /// Represents values used to select users by taxonomy from the data source.
    /// </summary>
    /// <remarks>
    /// <para>
    /// The <see cref="UserProperty"/> property specifies the field used to sort the returned users.
    /// </para>
    /// </remarks>
    [Serializable, DataContract]
    [KnownType(typeof(UserTaxonomyFilter))]
    public class UserTaxonomyCriteria : UserCriteria
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the UserTaxonomyCriteria class.
        /// </summary>
        public UserTaxonomyCriteria()
            : base()
        {
            this.TaxonomyGroupFilters = new List<UserTaxonomyFilterGroup>();
        }

        /// <summary>
        /// Initializes a new instance of the UserTaxonomyCriteria class.
        /// </summary>
        /// <param name="orderByField">Specifies the user property to use in sorting the returned users.</param>
        /// <param name="orderByDirection">Specifies the direction to sort the returned users in.</param>
        public UserTaxonomyCriteria(UserProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
            this.TaxonomyGroupFilters = new List<UserTaxonomyFilterGroup>();
        }

        #endregion

        #region Properties

        [DataMember]
        public List<UserTaxonomyFilterGroup> TaxonomyGroupFilters
        {
            get;
            set;
        }


        /// <summary>
        /// Lazily built and limited to Id and Path; a filter on any other taxonomy property fails
        /// the lookup.
        /// </summary>
        private Dictionary<UserTaxonomyProperty, string> _taxColumnMap = null;
        private Dictionary<UserTaxonomyProperty, string> TaxonomyColumnMap
        {
            get
            {
                if (_taxColumnMap == null)
                {
                    _taxColumnMap = new Dictionary<UserTaxonomyProperty, string>();
                    _taxColumnMap.Add(UserTaxonomyProperty.Id, "taxonomy_id");
                    _taxColumnMap.Add(UserTaxonomyProperty.Path, "taxonomy_path");
                }

                return _taxColumnMap;
            }
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a new taxonomy filter group and adds it to the UserTaxonomyCriteria.
        /// </summary>
        /// <param name="taxonomyPath">Taxonomy path to filter on.</param>
        /// <param name="recursive">True, if you want to criteria to be taxonomy path recursive.</param>
        /// <returns>Taxonomy Filter Group containing the filter.</returns>
        public UserTaxonomyFilterGroup AddFilter(string taxonomyPath, bool recursive = false)
        {
            UserTaxonomyFilterGroup criteriaFilterGroup = new UserTaxonomyFilterGroup();
            // We just add the one, and it applies to everything.
            criteriaFilterGroup.AddFilter(taxonomyPath, recursive, CriteriaFilterOperator.EqualTo);

            this.TaxonomyGroupFilters.Add(criteriaFilterGroup);

            return criteriaFilterGroup;
        }

        /// <summary>
        /// Creates a new taxonomy filter group and adds it to the UserTaxonomyCriteria.
        /// </summary>
        /// <param name="taxonomyId">Taxonomy ID to filter on.</param>
        /// <param name="recursive">True, if you want to criteria to be taxonomy path recursive.</param>
        /// <returns>Taxonomy Filter Group containing the filter.</returns>
        public UserTaxonomyFilterGroup AddFilter(long taxonomyId, bool recursive = false)
        {
            UserTaxonomyFilterGroup criteriaFilterGroup = new UserTaxonomyFilterGroup();

            criteriaFilterGroup.AddFilter(taxonomyId, recursive, CriteriaFilterOperator.EqualTo);
            this.TaxonomyGroupFilters.Add(criteriaFilterGroup);

            return criteriaFilterGroup;
        }

        /// <summary>
        /// Creates a new taxonomy filter group and adds it to the UserTaxonomyCriteria.
        /// </summary>
        /// <param name="taxonomyProperty">The taxonomy ID or path.</param>
        /// <param name="filterOperator">The type of comparison to make between a taxonomy ID or path and the filter criteria.</param>
        /// <param name="value">Taxonomy ID or path to filter on.</param>
        /// <param name="recursive">True, if you want to recursive search on the taxonomy that is filtered on.</param>
        /// <returns>Taxonomy Filter Group containing the filter.</returns>
        public UserTaxonomyFilterGroup AddFilter(UserTaxonomyProperty taxonomyProperty, CriteriaFilterOperator filterOperator, object value, bool recursive = false)
        {
            // Unlike the other overloads, the field and operator come from the caller, but each
            // call still produces a group with a single filter.
            UserTaxonomyFilter filter = new UserTaxonomyFilter();
            filter.Field = taxonomyProperty;
            filter.Operator = filterOperator;
            filter.Value = value;
            filter.Recursive = recursive;
            UserTaxonomyFilterGroup criteriaFilterGroup = new UserTaxonomyFilterGroup();
            criteriaFilterGroup.Filters.Add(filter);
            this.TaxonomyGroupFilters.Add(criteriaFilterGroup);

            return criteriaFilterGroup;
        }

        /// <summary>
        /// This method enables the base class to add parameters to the command that are unique to this class
        /// </summary>
        /// <param name="command">The command that receives the parameters.</param>
        protected override void GenerateAdditionalCommandParameters(DbCommand command)
        {
            foreach (UserTaxonomyFilterGroup Filter in this.TaxonomyGroupFilters)
            {
                // Parameter generation walks groups in the same order as GenerateSql so the names
                // line up with the SQL text.
                Filter.GenerateCommandParameters(command, this.TaxonomyColumnMap);
            }
        }

        /// <summary>
        /// This method enables the base class to add SQL clauses that are unique to this class
        /// </summary>
        /// <param name="command">The command that receives the parameters.</param>
        public override void GenerateSql(DbCommand command, Dictionary<UserProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            StringBuilder whereBuilder = new StringBuilder();
            foreach (UserTaxonomyFilterGroup Filter in this.TaxonomyGroupFilters)
            {
                // An empty group gets no parentheses or connector, yet its own SQL is still
                // appended below.
                if (Filter.Filters.Count > 0)
                {
                    if (whereBuilder.Length > 0)
                    {

                        LogicalOperation operation = this.Condition;
                        // Groups are joined with the criteria Condition, the same operator that
                        // joins them to the base clause.
                        if (operation == LogicalOperation.Or)
                            whereBuilder.Append("OR (");
                        else
                            whereBuilder.Append("AND (");
                    }
                    else
                    {
                        whereBuilder.Append("(");
                    }
                }
                whereBuilder.Append(Filter.GenerateSql(command, this.TaxonomyColumnMap));
                if (Filter.Filters.Count > 0)
                    whereBuilder.AppendLine(")");
            }

            // This checks the built text, so groups that produce no SQL leave no trailing AND or
            // OR.
            if (whereBuilder.Length > 0 && whereClause.Length > 0)
            {
                if (this.Condition == LogicalOperation.And)
                {
                    whereClause += " AND ";
                }
                else
                {
                    whereClause += " OR ";
                }
            }
            whereClause += whereBuilder.ToString();
        }

        public override string ToCacheKey()
        {
            List<CriteriaFilterGroup<UserTaxonomyProperty>> innerItems = this.TaxonomyGroupFilters.ConvertAll<CriteriaFilterGroup<UserTaxonomyProperty>>(f => { return f; });

            // The taxonomy groups are part of the key so criteria with different taxonomy filters
            // do not share cached results.
            return base.GetFilterGroupCacheKey<UserTaxonomyProperty>(innerItems) + ":" + base.ToCacheKey();
        }

        #endregion
    }

}
