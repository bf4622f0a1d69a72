namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Runtime.Serialization;
    using System.Text;

    /// <summary>
    /// Filters joined by one logical operation (<see cref="Condition"/>, And by default). A criteria
    /// wraps each group in parentheses.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CriteriaFilterGroup<T>
    {
        public CriteriaFilterGroup()
        {
            this.Filters = new List<CriteriaFilter<T>>();
            this.Condition = LogicalOperation.And;
        }

        [DataMember]
        public List<CriteriaFilter<T>> Filters { get; set; }

        /// <summary>How the filters of the group are joined.</summary>
        [DataMember]
        public LogicalOperation Condition { get; set; }

        public CriteriaFilter<T> AddFilter(T field, CriteriaFilterOperator filterOperator, object value)
        {
            CriteriaFilter<T> filter = new CriteriaFilter<T>(field, filterOperator, value);
            this.Filters.Add(filter);
            return filter;
        }

        /// <summary>The first filter on <paramref name="field"/>, or null.</summary>
        public CriteriaFilter<T> FindFieldFilter(T field)
        {
            return this.Filters.Find(f => f != null && EqualityComparer<T>.Default.Equals(f.Field, field));
        }

        /// <summary>
        /// The SQL test of the group (without the surrounding parentheses), its values put on
        /// <paramref name="command"/>. Empty when the group holds no filter.
        /// </summary>
        public string GenerateSql(DbCommand command, Dictionary<T, string> columnMap)
        {
            StringBuilder builder = new StringBuilder();
            string joiner = this.Condition == LogicalOperation.Or ? " OR " : " AND ";
            foreach (CriteriaFilter<T> filter in this.Filters)
            {
                if (builder.Length > 0)
                {
                    builder.Append(joiner);
                }
                builder.Append('(');
                filter.GenerateSql(builder, command, ColumnFor(columnMap, filter.Field));
                builder.Append(')');
            }
            return builder.ToString();
        }

        /// <summary>Puts the values of every filter of the group on <paramref name="command"/>.</summary>
        public void GenerateCommandParameters(DbCommand command, Dictionary<T, string> columnMap)
        {
            foreach (CriteriaFilter<T> filter in this.Filters)
            {
                filter.GenerateCommandParameters(command, ColumnFor(columnMap, filter.Field));
            }
        }

        /// <summary>A text form of the group for cache keys.</summary>
        public string ToCacheKey()
        {
            StringBuilder key = new StringBuilder(this.Condition.ToString()).Append('(');
            foreach (CriteriaFilter<T> filter in this.Filters)
            {
                key.Append(filter.ToCacheKey()).Append(';');
            }
            return key.Append(')').ToString();
        }

        /// <summary>The column of <paramref name="field"/>; a field the map lacks cannot be filtered on.</summary>
        internal static string ColumnFor(Dictionary<T, string> columnMap, T field)
        {
            string column;
            if (columnMap == null || !columnMap.TryGetValue(field, out column))
            {
                throw new ArgumentException("The field " + field + " has no column to filter or sort on.", "columnMap");
            }
            return column;
        }
    }
}
