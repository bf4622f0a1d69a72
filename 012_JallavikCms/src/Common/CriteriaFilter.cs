/*
 * Turns one condition of a criteria (a field, an operator and a value) into a SQL test on a column
 * and binds its values to a command as parameters. The untyped base keeps the field boxed, and the
 * generic subclass reads and writes it as the enumeration T. GenerateSql first calls
 * BindParameters, which gets the operator's values from ParameterValues, adds them to the command
 * as "@p" plus the command's parameter count, and remembers the names for that command. Because of
 * that memory, calling GenerateCommandParameters and GenerateSql on the same command binds each
 * value once. ToCacheKey gives a text form that Criteria and CriteriaFilterGroup join into their
 * own keys.
 */
namespace Jallavik.Cms.Common
{
    using System;
    using System.Collections;
    using System.Collections.Generic;
    using System.Data.Common;
    using System.Runtime.Serialization;
    using System.Text;

    /// <summary>
    /// One condition of a criteria: a field, an operator and a value. It writes its SQL test against
    /// a column and puts its value on the command as a parameter.
    /// </summary>
    [Serializable]
    [DataContract]
    public class CriteriaFilter
    {
        /// <summary>The field the filter tests, boxed.</summary>
        protected object field;

        /// <summary>
        /// The command that parameterNames belongs to; it is not serialized, so a filter that was
        /// read back binds afresh.
        /// </summary>
        [NonSerialized]
        private DbCommand boundCommand;

        /// <summary>
        /// The names BindParameters added to boundCommand, in the order ParameterValues gives the
        /// values.
        /// </summary>
        [NonSerialized]
        private List<string> parameterNames;

        public CriteriaFilter()
        {
        }

        public CriteriaFilter(object field, CriteriaFilterOperator filterOperator, object value)
        {
            this.field = field;
            this.Operator = filterOperator;
            this.Value = value;
        }

        /// <summary>
        /// Used by Criteria.AddFilter to fill in a filter that CreateNewFilter made with the
        /// parameterless constructor; it sets the same three values as the constructor.
        /// </summary>
        internal void Assign(object field, CriteriaFilterOperator filterOperator, object value)
        {
            this.field = field;
            this.Operator = filterOperator;
            this.Value = value;
        }

        /// <summary>The field the filter tests.</summary>
        public object PropertyToCriteriaField
        {
            get { return this.field; }
        }

        [DataMember]
        public CriteriaFilterOperator Operator { get; set; }

        [DataMember]
        public object Value { get; set; }

        /// <summary>
        /// Appends the test of this filter on <paramref name="columnName"/> to
        /// <paramref name="whereGroupBuilder"/> and puts its values on <paramref name="command"/>.
        /// </summary>
        public virtual void GenerateSql(StringBuilder whereGroupBuilder, DbCommand command, string columnName)
        {
            // Binding comes first because the test text uses the names. An operator with no values
            // gets an empty list.
            List<string> names = this.BindParameters(command);
            switch (this.Operator)
            {
                case CriteriaFilterOperator.EqualTo:
                    // With a null value ParameterValues gives nothing, so names[0] is never read.
                    // Example: value 5 on column Id of an empty command gives "Id = @p0".
                    whereGroupBuilder.Append(this.Value == null ? columnName + " IS NULL" : columnName + " = " + names[0]);
                    break;
                case CriteriaFilterOperator.NotEqualTo:
                case CriteriaFilterOperator.IsNotEqualTo:
                    whereGroupBuilder.Append(this.Value == null ? columnName + " IS NOT NULL" : columnName + " <> " + names[0]);
                    break;
                case CriteriaFilterOperator.GreaterThan:
                    whereGroupBuilder.Append(columnName + " > " + names[0]);
                    break;
                case CriteriaFilterOperator.LessThan:
                    whereGroupBuilder.Append(columnName + " < " + names[0]);
                    break;
                case CriteriaFilterOperator.GreaterThanOrEqualTo:
                    whereGroupBuilder.Append(columnName + " >= " + names[0]);
                    break;
                case CriteriaFilterOperator.LessThanOrEqualTo:
                    whereGroupBuilder.Append(columnName + " <= " + names[0]);
                    break;
                case CriteriaFilterOperator.StartsWith:
                case CriteriaFilterOperator.EndsWith:
                case CriteriaFilterOperator.Contains:
                    // The three operators write the same test, and only the pattern differs (see
                    // ParameterValues). Example: Contains "50%" binds "%50\%%". The C# "'\\'" is
                    // the SQL escape character '\', which EscapeLike uses.
                    whereGroupBuilder.Append(columnName + " LIKE " + names[0] + " ESCAPE '\\'");
                    break;
                case CriteriaFilterOperator.DoesNotContain:
                    whereGroupBuilder.Append(columnName + " NOT LIKE " + names[0] + " ESCAPE '\\'");
                    break;
                case CriteriaFilterOperator.Like:
                    // Like binds the value unescaped and has no ESCAPE clause, so the caller's own
                    // % and _ act as wildcards.
                    whereGroupBuilder.Append(columnName + " LIKE " + names[0]);
                    break;
                case CriteriaFilterOperator.In:
                case CriteriaFilterOperator.NotIn:
                case CriteriaFilterOperator.EqualToList:
                case CriteriaFilterOperator.NotEqualToList:
                    // EqualToList and NotEqualToList behave exactly as In and NotIn.
                    bool inList = this.Operator == CriteriaFilterOperator.In || this.Operator == CriteriaFilterOperator.EqualToList;
                    if (names.Count == 0)
                    {
                        // An empty list matches nothing for In and everything for NotIn.
                        whereGroupBuilder.Append(inList ? "1 = 0" : "1 = 1");
                    }
                    else
                    {
                        // Example: value "3, 4,,5" on a command that already has two parameters
                        // binds "3", "4" and "5" and writes "Col IN (@p2, @p3, @p4)".
                        whereGroupBuilder.Append(columnName)
                            .Append(inList ? " IN (" : " NOT IN (")
                            .Append(string.Join(", ", names.ToArray()))
                            .Append(")");
                    }
                    break;
                // StoredProcedure and SubClause write the same IN test as InSubClause. The text of
                // the value goes into the SQL as it is, and no parameter is bound.
                case CriteriaFilterOperator.InSubClause:
                case CriteriaFilterOperator.StoredProcedure:
                case CriteriaFilterOperator.SubClause:
                    // The value is a sub-select that the calling code wrote.
                    whereGroupBuilder.Append(columnName + " IN (" + Convert.ToString(this.Value) + ")");
                    break;
                case CriteriaFilterOperator.IsNull:
                    // IsTrue reads null, true and any text other than a bool word as true. So
                    // IsNull with value false (or "false") tests IS NOT NULL.
                    whereGroupBuilder.Append(columnName + (IsTrue(this.Value) ? " IS NULL" : " IS NOT NULL"));
                    break;
#pragma warning disable 618
                case CriteriaFilterOperator.IsNotNull:
#pragma warning restore 618
                    whereGroupBuilder.Append(columnName + (IsTrue(this.Value) ? " IS NOT NULL" : " IS NULL"));
                    break;
                default:
                    throw new NotSupportedException("The filter operator " + this.Operator + " is not supported.");
            }
        }

        /// <summary>
        /// Puts the values of this filter on <paramref name="command"/> as parameters, under the
        /// names that <see cref="GenerateSql(StringBuilder, DbCommand, string)"/> writes; each value
        /// goes on a command once.
        /// </summary>
        public void GenerateCommandParameters(DbCommand command, string columnName)
        {
            // The column name plays no part in binding. Binding here and then calling GenerateSql
            // with the same command reuses these parameter names.
            this.BindParameters(command);
        }

        /// <summary>A text form of the filter for cache keys.</summary>
        public virtual string ToCacheKey()
        {
            StringBuilder key = new StringBuilder();
            // The field, the operator name and the value are separated by spaces. Example: Title,
            // Contains, "abc" gives "Title Contains abc". A null field or value adds empty text.
            key.Append(Convert.ToString(this.field)).Append(' ').Append(this.Operator).Append(' ');
            IEnumerable values = this.Value as IEnumerable;
            // A string is a sequence of chars, so it is excluded here to keep it whole. A list {1,
            // 2} gives "[1,2,]".
            if (values != null && !(this.Value is string))
            {
                key.Append('[');
                foreach (object item in values)
                {
                    key.Append(Convert.ToString(item)).Append(',');
                }
                key.Append(']');
            }
            else
            {
                key.Append(Convert.ToString(this.Value));
            }
            return key.ToString();
        }

        private List<string> BindParameters(DbCommand command)
        {
            if (command == null)
            {
                throw new ArgumentNullException("command");
            }
            // Only the same command instance reuses the names. Binding to another command adds
            // fresh parameters there.
            if (object.ReferenceEquals(this.boundCommand, command) && this.parameterNames != null)
            {
                return this.parameterNames;
            }

            List<string> names = new List<string>();
            foreach (object value in this.ParameterValues())
            {
                DbParameter parameter = command.CreateParameter();
                // Numbering by the command's current count keeps filters bound one after another
                // on one command from clashing. Example: a command with two parameters gets "@p2"
                // next.
                parameter.ParameterName = "@p" + command.Parameters.Count;
                // A null value becomes DBNull.Value, which ADO.NET uses for a database null. Nulls
                // reach here from list items or the default case.
                parameter.Value = value ?? DBNull.Value;
                command.Parameters.Add(parameter);
                names.Add(parameter.ParameterName);
            }
            this.boundCommand = command;
            this.parameterNames = names;
            return names;
        }

        private IEnumerable<object> ParameterValues()
        {
            switch (this.Operator)
            {
                case CriteriaFilterOperator.In:
                case CriteriaFilterOperator.NotIn:
                case CriteriaFilterOperator.EqualToList:
                case CriteriaFilterOperator.NotEqualToList:
                    // One parameter for each item of the list.
                    return ListValues(this.Value);
                case CriteriaFilterOperator.StartsWith:
                    return new object[] { EscapeLike(this.Value) + "%" };
                case CriteriaFilterOperator.EndsWith:
                    return new object[] { "%" + EscapeLike(this.Value) };
                case CriteriaFilterOperator.Contains:
                case CriteriaFilterOperator.DoesNotContain:
                    return new object[] { "%" + EscapeLike(this.Value) + "%" };
                case CriteriaFilterOperator.InSubClause:
                case CriteriaFilterOperator.StoredProcedure:
                case CriteriaFilterOperator.SubClause:
                case CriteriaFilterOperator.IsNull:
#pragma warning disable 618
                case CriteriaFilterOperator.IsNotNull:
#pragma warning restore 618
                    // These operators bind nothing: the value is either written into the text or
                    // read only as a flag by IsTrue.
                    return new object[0];
                case CriteriaFilterOperator.EqualTo:
                case CriteriaFilterOperator.NotEqualTo:
                case CriteriaFilterOperator.IsNotEqualTo:
                    // A null value binds nothing here, matching the IS NULL and IS NOT NULL tests
                    // that GenerateSql writes for it.
                    return this.Value == null ? new object[0] : new object[] { ToDbValue(this.Value) };
                default:
                    return new object[] { ToDbValue(this.Value) };
            }
        }

        /// <summary>The items of a list value: a sequence, or a comma-separated text.</summary>
        private static IEnumerable<object> ListValues(object value)
        {
            // Text items stay trimmed strings and are not passed to ToDbValue. Empty parts are
            // dropped, so "1,,2" gives two items. A null value gives an empty list, which
            // GenerateSql turns into 1 = 0 for In and 1 = 1 for NotIn.
            List<object> items = new List<object>();
            string text = value as string;
            if (text != null)
            {
                foreach (string part in text.Split(','))
                {
                    if (part.Trim().Length > 0)
                    {
                        items.Add(part.Trim());
                    }
                }
            }
            else if (value is IEnumerable)
            {
                foreach (object item in (IEnumerable)value)
                {
                    items.Add(ToDbValue(item));
                }
            }
            else if (value != null)
            {
                items.Add(ToDbValue(value));
            }
            return items;
        }

        private static object ToDbValue(object value)
        {
            // An enum becomes a value of its underlying integer type, so the parameter carries a
            // number. Example: an int-backed member with value 3 becomes the int 3.
            if (value != null && value.GetType().IsEnum)
            {
                return Convert.ChangeType(value, Enum.GetUnderlyingType(value.GetType()));
            }
            return value;
        }

        private static string EscapeLike(object value)
        {
            // The backslash is escaped first. Otherwise the backslashes added before %, _ and [
            // would be doubled too. The [ is escaped because SQL Server's LIKE reads a bracket as
            // the start of a character set. Example: "a_b" becomes "a\_b".
            return Convert.ToString(value).Replace("\\", "\\\\").Replace("%", "\\%").Replace("_", "\\_").Replace("[", "\\[");
        }

        private static bool IsTrue(object value)
        {
            if (value == null)
            {
                // A null value counts as true, so IsNull with no value tests IS NULL.
                return true;
            }
            bool flag;
            if (value is bool)
            {
                return (bool)value;
            }
            // bool.TryParse ignores case, so "False" is false. Text that is not a bool word, such
            // as "no", counts as true.
            return !bool.TryParse(Convert.ToString(value), out flag) || flag;
        }
    }

    /// <summary>A filter on a field of the property enumeration <typeparamref name="T"/>.</summary>
    [Serializable]
    [DataContract]
    public class CriteriaFilter<T> : CriteriaFilter
    {
        public CriteriaFilter()
        {
        }

        public CriteriaFilter(T field, CriteriaFilterOperator filterOperator, object value)
            : base(field, filterOperator, value)
        {
        }

        [DataMember]
        public T Field
        {
            // A field that was never set reads as default(T), the enumeration's zero value.
            get { return this.field == null ? default(T) : (T)this.field; }
            set { this.field = value; }
        }
    }
}
