namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Runtime.Serialization;
    using System.Text;

    /// <summary>
    /// Selects, orders and pages items whose properties are named by the enumeration
    /// <typeparamref name="T"/>. A data layer hands in a map from property to column and gets the
    /// WHERE and ORDER BY text, with every value as a command parameter.
    /// </summary>
    /// <remarks>
    /// The WHERE text joins <see cref="Filters"/> and <see cref="FilterGroups"/> (each group in
    /// parentheses) by <see cref="Condition"/>; <see cref="RequiredFilterGroup"/> and
    /// <see cref="RequiredFilterSql"/> are joined to that with AND.
    /// </remarks>
    [Serializable]
    [DataContract]
    public class Criteria<T>
    {
        /// <summary>Filters of a type that does not carry <typeparamref name="T"/> (see <see cref="CreateNewFilter"/>).</summary>
        protected List<CriteriaFilter> filters = new List<CriteriaFilter>();

        public Criteria()
            : this(default(T), EkEnumeration.OrderByDirection.Ascending)
        {
        }

        public Criteria(T orderByField)
            : this(orderByField, EkEnumeration.OrderByDirection.Ascending)
        {
        }

        public Criteria(T orderByField, EkEnumeration.OrderByDirection orderByDirection)
        {
            this.OrderByField = orderByField;
            this.OrderByDirection = orderByDirection;
            this.Condition = LogicalOperation.And;
            this.PagingInfo = new PagingInfo();
            this.Filters = new List<CriteriaFilter<T>>();
            this.FilterGroups = new List<CriteriaFilterGroup<T>>();
        }

        /// <summary>Gives a criteria that a serializer made without a constructor its list of other filters.</summary>
        [OnDeserialized]
        private void OnDeserialized(StreamingContext context)
        {
            if (this.filters == null)
            {
                this.filters = new List<CriteriaFilter>();
            }
        }

        [DataMember]
        public T OrderByField { get; set; }

        [DataMember]
        public EkEnumeration.OrderByDirection OrderByDirection { get; set; }

        /// <summary>How the filters and the filter groups are joined.</summary>
        [DataMember]
        public LogicalOperation Condition { get; set; }

        /// <summary>The page to read; its TotalRecords is set by the data layer.</summary>
        [DataMember]
        public PagingInfo PagingInfo { get; set; }

        [DataMember]
        public List<CriteriaFilter<T>> Filters { get; set; }

        [DataMember]
        public List<CriteriaFilterGroup<T>> FilterGroups { get; set; }

        /// <summary>
        /// When set, <see cref="PopulateCommand"/> gives one value instead of the rows: the count of
        /// the matching items whose <see cref="AggregateField"/> has a value.
        /// </summary>
        [DataMember]
        public bool UseAggregation { get; set; }

        [DataMember]
        public T AggregateField { get; set; }

        /// <summary>The field the items are grouped by and the function of the group (014's alias managers carry them from one criteria to another).</summary>
        [DataMember]
        public T GroupByField { get; set; }

        [DataMember]
        public GroupByOperation GroupByOperation { get; set; }

        /// <summary>The fields a control asks for; the catalog data layer reads a list that names any as a control's request.</summary>
        [DataMember]
        public List<T> Columns
        {
            get { return this.columns ?? (this.columns = new List<T>()); }
            set { this.columns = value; }
        }

        private List<T> columns;

        /// <summary>A group that every item must match, whatever <see cref="Condition"/> is.</summary>
        [DataMember]
        public CriteriaFilterGroup<T> RequiredFilterGroup { get; set; }

        /// <summary>SQL that every item must match, written by the data layer.</summary>
        [DataMember]
        public string RequiredFilterSql { get; set; }

        /// <summary>Makes the filter that <see cref="AddFilter"/> fills in.</summary>
        public virtual CriteriaFilter CreateNewFilter()
        {
            return new CriteriaFilter<T>();
        }

        /// <summary>
        /// Adds a filter. When <see cref="CreateNewFilter"/> makes a filter that does not carry
        /// <typeparamref name="T"/>, that filter is kept apart and null is given back.
        /// </summary>
        public virtual CriteriaFilter<T> AddFilter(T field, CriteriaFilterOperator filterOperator, object value)
        {
            CriteriaFilter created = this.CreateNewFilter();
            CriteriaFilter<T> filter = created as CriteriaFilter<T>;
            if (filter == null)
            {
                created.Assign(field, filterOperator, value);
                this.filters.Add(created);
                return null;
            }
            filter.Field = field;
            filter.Operator = filterOperator;
            filter.Value = value;
            this.Filters.Add(filter);
            return filter;
        }

        /// <summary>The first filter on <paramref name="field"/>, or null.</summary>
        public CriteriaFilter<T> FindFieldFilter(T field)
        {
            return this.Filters.Find(f => f != null && EqualityComparer<T>.Default.Equals(f.Field, field));
        }

        /// <summary>Every filter on <paramref name="field"/>.</summary>
        public List<CriteriaFilter<T>> FindAllFieldFilters(T field)
        {
            return this.Filters.FindAll(f => f != null && EqualityComparer<T>.Default.Equals(f.Field, field));
        }

        /// <summary>
        /// Writes the WHERE text (without WHERE; empty when nothing filters) and the ORDER BY text
        /// (without ORDER BY; empty when the map has no column for <see cref="OrderByField"/>), and
        /// puts the values on <paramref name="command"/>.
        /// </summary>
        public virtual void GenerateSql(DbCommand command, Dictionary<T, string> columnMap, out string whereClause, out string orderByClause)
        {
            string joiner = this.Condition == LogicalOperation.Or ? " OR " : " AND ";
            StringBuilder optional = new StringBuilder();
            foreach (CriteriaFilter<T> filter in this.Filters)
            {
                AppendTerm(optional, joiner, builder => filter.GenerateSql(builder, command, CriteriaFilterGroup<T>.ColumnFor(columnMap, filter.Field)));
            }
            foreach (CriteriaFilter filter in this.filters)
            {
                AppendTerm(optional, joiner, builder => filter.GenerateSql(builder, command, CriteriaFilterGroup<T>.ColumnFor(columnMap, (T)filter.PropertyToCriteriaField)));
            }
            foreach (CriteriaFilterGroup<T> group in this.FilterGroups)
            {
                string groupSql = group.GenerateSql(command, columnMap);
                if (groupSql.Length > 0)
                {
                    AppendTerm(optional, joiner, builder => builder.Append(groupSql));
                }
            }

            StringBuilder where = new StringBuilder();
            if (!string.IsNullOrEmpty(this.RequiredFilterSql))
            {
                AppendTerm(where, " AND ", builder => builder.Append(this.RequiredFilterSql));
            }
            if (this.RequiredFilterGroup != null)
            {
                string requiredSql = this.RequiredFilterGroup.GenerateSql(command, columnMap);
                if (requiredSql.Length > 0)
                {
                    AppendTerm(where, " AND ", builder => builder.Append(requiredSql));
                }
            }
            if (optional.Length > 0)
            {
                string optionalSql = optional.ToString();
                AppendTerm(where, " AND ", builder => builder.Append(optionalSql));
            }
            whereClause = where.ToString();

            // A field without a column gives no order: the data layers then order by their key.
            string orderColumn;
            orderByClause = columnMap != null && columnMap.TryGetValue(this.OrderByField, out orderColumn)
                ? orderColumn + (this.OrderByDirection == EkEnumeration.OrderByDirection.Descending ? " DESC" : " ASC")
                : string.Empty;

            this.GenerateAdditionalCommandParameters(command);
        }

        /// <summary>
        /// Sets <paramref name="command"/> to a batch of two result sets over
        /// <paramref name="tableName"/> (a table or view): the rows of the page that
        /// <see cref="PagingInfo"/> names, in order, then one row whose first column is the count of
        /// all matching rows.
        /// </summary>
        public virtual void PopulateCommand(DbCommand command, Dictionary<T, string> columnMap, string tableName)
        {
            string whereClause;
            string orderByClause;
            this.GenerateSql(command, columnMap, out whereClause, out orderByClause);
            string where = whereClause.Length > 0 ? " WHERE " + whereClause : string.Empty;
            if (this.UseAggregation)
            {
                command.CommandType = System.Data.CommandType.Text;
                command.CommandText = "SELECT COUNT(" + CriteriaFilterGroup<T>.ColumnFor(columnMap, this.AggregateField) + ") FROM " + tableName + where + ";";
                return;
            }

            StringBuilder sql = new StringBuilder();
            if (this.PagingInfo != null && this.PagingInfo.RecordsPerPage > 0)
            {
                AddParameter(command, "@StartRow", this.PagingInfo.StartRow);
                AddParameter(command, "@EndRow", this.PagingInfo.EndRow);
                sql.Append("SELECT * FROM (SELECT *, ROW_NUMBER() OVER (ORDER BY ").Append(orderByClause.Length > 0 ? orderByClause : "(SELECT NULL)")
                    .Append(") AS RowNumber FROM ").Append(tableName).Append(where)
                    .AppendLine(") AS PagedResults WHERE RowNumber BETWEEN @StartRow AND @EndRow ORDER BY RowNumber;");
            }
            else
            {
                sql.Append("SELECT * FROM ").Append(tableName).Append(where)
                    .Append(orderByClause.Length > 0 ? " ORDER BY " + orderByClause : string.Empty).AppendLine(";");
            }
            sql.Append("SELECT COUNT(*) FROM ").Append(tableName).Append(where).Append(';');

            command.CommandType = System.Data.CommandType.Text;
            command.CommandText = sql.ToString();
        }

        /// <summary>
        /// Lets a derived criteria put the values of its own filters on the command; called at the
        /// end of <see cref="GenerateSql"/>.
        /// </summary>
        protected virtual void GenerateAdditionalCommandParameters(DbCommand command)
        {
        }

        /// <summary>A key that differs for criteria that select, order or page differently.</summary>
        public virtual string ToCacheKey()
        {
            StringBuilder key = new StringBuilder(this.GetType().FullName);
            key.Append(":order:").Append(this.OrderByField).Append(' ').Append(this.OrderByDirection);
            key.Append(":condition:").Append(this.Condition);
            if (this.PagingInfo != null)
            {
                key.Append(":page:").Append(this.PagingInfo.CurrentPage).Append('/').Append(this.PagingInfo.RecordsPerPage);
            }
            key.Append(":filters:");
            foreach (CriteriaFilter<T> filter in this.Filters)
            {
                key.Append(filter.ToCacheKey()).Append(';');
            }
            foreach (CriteriaFilter filter in this.filters)
            {
                key.Append(filter.ToCacheKey()).Append(';');
            }
            key.Append(":groups:").Append(this.GetFilterGroupCacheKey(this.FilterGroups));
            if (this.RequiredFilterGroup != null)
            {
                key.Append(":required:").Append(this.RequiredFilterGroup.ToCacheKey());
            }
            if (!string.IsNullOrEmpty(this.RequiredFilterSql))
            {
                key.Append(":requiredSql:").Append(this.RequiredFilterSql);
            }
            return key.ToString();
        }

        /// <summary>A cache key part for a list of filter groups.</summary>
        protected string GetFilterGroupCacheKey<U>(List<CriteriaFilterGroup<U>> filterGroups)
        {
            StringBuilder key = new StringBuilder();
            if (filterGroups != null)
            {
                foreach (CriteriaFilterGroup<U> group in filterGroups)
                {
                    key.Append(group.ToCacheKey());
                }
            }
            return key.ToString();
        }

        private static void AppendTerm(StringBuilder builder, string joiner, Action<StringBuilder> term)
        {
            if (builder.Length > 0)
            {
                builder.Append(joiner);
            }
            builder.Append('(');
            term(builder);
            builder.Append(')');
        }

        private static void AddParameter(DbCommand command, string name, object value)
        {
            DbParameter parameter = command.CreateParameter();
            parameter.ParameterName = name;
            parameter.Value = value;
            command.Parameters.Add(parameter);
        }
    }
}
