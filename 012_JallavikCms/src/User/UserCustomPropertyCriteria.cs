/*
 * Selects users by custom property through groups of exactly two filters each. In every group,
 * Filters[0] matches the property's name or ID by equality and Filters[1] compares its value with
 * the caller's operator. GenerateSql and GenerateAdditionalCommandParameters read the filters by
 * position and map each field to a view column through MetadataColumnMap. GenerateSql turns each
 * group into a "User_id IN (subquery)" clause and joins the groups, and the result, to the base
 * where clause with Condition. ToCacheKey folds the groups into the base key, so criteria that
 * differ only in these filters cache separately.
 */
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
    public class UserCustomPropertyFilter : CriteriaFilter<UserCustomPropertyProperties>
    {
        public UserCustomPropertyFilter()
            : base()
        { }
    }

    [Serializable]
    public class UserCustomPropertyFilterGroup : CriteriaFilterGroup<UserCustomPropertyProperties>
    {
        /// <summary>
        /// The name filter is added first and the value filter second. Generation reads them by
        /// index, so changing this order would compare the wrong view columns.
        /// </summary>
        internal static UserCustomPropertyFilterGroup CreateFilterGroup(string propertyName, CriteriaFilterOperator filterOperator, object propertyValue)
        {
            UserCustomPropertyFilterGroup criteriaFilterGroup = new UserCustomPropertyFilterGroup();
            UserCustomPropertyFilter nameFilter = new UserCustomPropertyFilter();
            nameFilter.Field = UserCustomPropertyProperties.Name;
            nameFilter.Operator = CriteriaFilterOperator.EqualTo;
            nameFilter.Value = propertyName;
            criteriaFilterGroup.Filters.Add(nameFilter);

            UserCustomPropertyFilter valueFilter = new UserCustomPropertyFilter();
            valueFilter.Field = UserCustomPropertyProperties.Value;
            valueFilter.Operator = filterOperator;
            valueFilter.Value = propertyValue;
            criteriaFilterGroup.Filters.Add(valueFilter);

            return criteriaFilterGroup;
        }

        /// <summary>
        /// Same layout as the name overload, but Filters[0] matches the property ID column instead
        /// of the name.
        /// </summary>
        internal static UserCustomPropertyFilterGroup CreateFilterGroup(long propertyId, CriteriaFilterOperator filterOperator, object propertyValue)
        {
            UserCustomPropertyFilterGroup criteriaFilterGroup = new UserCustomPropertyFilterGroup();
            UserCustomPropertyFilter nameFilter = new UserCustomPropertyFilter();
            nameFilter.Field = UserCustomPropertyProperties.Id;
            nameFilter.Operator = CriteriaFilterOperator.EqualTo;
            nameFilter.Value = propertyId;
            criteriaFilterGroup.Filters.Add(nameFilter);

            UserCustomPropertyFilter valueFilter = new UserCustomPropertyFilter();
            valueFilter.Field = UserCustomPropertyProperties.Value;
            valueFilter.Operator = filterOperator;
            valueFilter.Value = propertyValue;
            criteriaFilterGroup.Filters.Add(valueFilter);

            return criteriaFilterGroup;
        }

    }

    /// <summary>
    /// Represents values used to select users by their custom properties from the data source.
    /// </summary>
    /// <remarks>
    /// <para>
    /// The <see cref="UserProperty"/> property specifies the field used to sort the returned users.
    /// </para>
    /// </remarks>
    [Serializable, DataContract]
    public class UserCustomPropertyCriteria : UserCriteria
    {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of the UserCustomPropertyCriteria class.
        /// </summary>
        public UserCustomPropertyCriteria() : base()
        {
            // Both constructors create the list, so AddFilter and GenerateSql can use it at once.
            // Any value later assigned must not be null.
            this.CustomPropertyFilterGroups = new List<UserCustomPropertyFilterGroup>();
        }

        /// <summary>
        /// Initializes a new instance of the UserCustomPropertyCriteria class.
        /// </summary>
        /// <param name="orderByField">Specifies the user property to use in sorting the returned users.</param>
        /// <param name="orderByDirection">Specifies the direction to sort the returned users in.</param>
        public UserCustomPropertyCriteria(UserProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection)
        {
            this.CustomPropertyFilterGroups = new List<UserCustomPropertyFilterGroup>();
        }

        #endregion

        #region Properties
        [DataMember]
        public List<UserCustomPropertyFilterGroup> CustomPropertyFilterGroups
        { 
            get; 
            set; 
        }

        /// <summary>
        /// Built once on first use. Only Id, Name and Value have columns, so a filter on any other
        /// field makes the dictionary lookup in generation throw.
        /// </summary>
        private Dictionary<UserCustomPropertyProperties, string> _metaColumnMap = null;
        private Dictionary<UserCustomPropertyProperties, string> MetadataColumnMap
        {
            get
            {
                if (_metaColumnMap == null)
                {
                    _metaColumnMap = new Dictionary<UserCustomPropertyProperties, string>();
                    _metaColumnMap.Add(UserCustomPropertyProperties.Id, "DefinitionId");
                    _metaColumnMap.Add(UserCustomPropertyProperties.Name, "DefinitionName");
                    _metaColumnMap.Add(UserCustomPropertyProperties.Value, "value");
                }
                return _metaColumnMap;
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Creates a new custom permission filter group and adds it to the UserCustomPropertyCriteria.
        /// </summary>
        /// <param name="propertyName">Name of the property to filter on.</param>
        /// <param name="value">Value to filter on.</param>
        /// <param name="filterOperator">Criteria Filter Operator that determines how to filter on the items field.</param>
        /// <returns>Custom Property Filter Group containing the filter.</returns>
        public UserCustomPropertyFilterGroup AddFilter(string propertyName, CriteriaFilterOperator filterOperator, object value)
        {
            UserCustomPropertyFilterGroup criteriaFilterGroup = UserCustomPropertyFilterGroup.CreateFilterGroup(propertyName, filterOperator, value);

            this.CustomPropertyFilterGroups.Add(criteriaFilterGroup);

            return criteriaFilterGroup;
        }

        public UserCustomPropertyFilterGroup AddFilter(long propertyId, CriteriaFilterOperator filterOperator, object value)
        {
            UserCustomPropertyFilterGroup criteriaFilterGroup = UserCustomPropertyFilterGroup.CreateFilterGroup(propertyId, filterOperator, value);

            this.CustomPropertyFilterGroups.Add(criteriaFilterGroup);

            return criteriaFilterGroup;
        }

        /// <summary>
        /// Adds parameters for the two filters of each group. It passes the same mapped column
        /// names that GenerateSql passes, so the parameters line up with the SQL text. Each group
        /// needs at least two filters.
        /// </summary>
        protected override void GenerateAdditionalCommandParameters(DbCommand command)
        {
            foreach (UserCustomPropertyFilterGroup nameValuePair in this.CustomPropertyFilterGroups)
            {
                nameValuePair.Filters[0].GenerateCommandParameters(command, this.MetadataColumnMap[nameValuePair.Filters[0].Field]);
                nameValuePair.Filters[1].GenerateCommandParameters(command, this.MetadataColumnMap[nameValuePair.Filters[1].Field]);

            }
        }

        /// <summary>
        /// Calls the base first for its where and order-by clauses, then appends the custom
        /// property clauses to the where clause. With base clause "W", Condition And and one name
        /// group, the result is "W AND  User_id IN (select UserId from UserCustomPropertyListView
        /// where &lt;DefinitionName test&gt;AND&lt;value test&gt;)".
        /// </summary>
        public override void GenerateSql(DbCommand command, Dictionary<UserProperty, string> columnMap, out string whereClause, out string orderByClause)
        {
            base.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            StringBuilder whereGroupBuilder = new StringBuilder();

            foreach (UserCustomPropertyFilterGroup subGroup in this.CustomPropertyFilterGroups)
            {
                // A connector goes only between groups, never before the first.
                if (whereGroupBuilder.Length > 0)
                {
                    // The same Condition joins the groups to each other and to the base clause, so
                    // Or widens the whole query.
                    if (this.Condition == LogicalOperation.And)
                    {
                        whereGroupBuilder.AppendLine("AND");
                    }
                    else
                    {
                        whereGroupBuilder.AppendLine("OR");
                    }
                }
                whereGroupBuilder.Append(" User_id IN (select UserId from UserCustomPropertyListView where ");
                subGroup.Filters[0].GenerateSql(whereGroupBuilder, command, this.MetadataColumnMap[subGroup.Filters[0].Field]);
                // Inside one subquery the name or ID test and the value test are always joined
                // with AND, whatever Condition is.
                whereGroupBuilder.AppendLine("AND");
                subGroup.Filters[1].GenerateSql(whereGroupBuilder, command, this.MetadataColumnMap[subGroup.Filters[1].Field]);
                whereGroupBuilder.Append(")");

            }
            // The connector is added only when both the base clause and the group text are
            // non-empty, so neither side leaves a dangling AND or OR.
            if (whereClause.Length > 0 && whereGroupBuilder.ToString() != "")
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
            whereClause += whereGroupBuilder.ToString();
        }

        public override string ToCacheKey()
        {
            // The identity ConvertAll upcasts the list, because a list of the derived group type
            // is not a list of the base group type the helper takes.
            List<CriteriaFilterGroup<UserCustomPropertyProperties>> innerItems = this.CustomPropertyFilterGroups.ConvertAll<CriteriaFilterGroup<UserCustomPropertyProperties>>(f => { return f; });

                return base.GetFilterGroupCacheKey<UserCustomPropertyProperties>(innerItems) + ":" + base.ToCacheKey();
        }
        #endregion
    }
}
