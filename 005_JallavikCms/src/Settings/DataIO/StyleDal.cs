/*
 * Stores and reads authoring styles in authoring_style_tbl, opening a new SqlConnection for each
 * call. Add, Update and Delete all go through Execute, which binds the same six parameters from a
 * StyleData whether or not the statement uses them. GetList leaves the command text to the
 * criteria, reads the page of rows from the first result set and then takes the total count from a
 * second one.
 */
namespace Jallavik.Cms.Settings.DataIO
{
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Settings.Authoring;

    /// <summary>
    /// Data access for the authoring styles (authoring_style_tbl, see src/Sql/authoring_style_tbl.sql).
    /// </summary>
    internal class StyleDal : BaseBusinessDal
    {
        /// <summary>
        /// Only GetList uses this name; the statements in Add, Update and Delete spell the table
        /// out themselves, so renaming the table means changing both places.
        /// </summary>
        private const string StyleTable = "authoring_style_tbl";

        public StyleDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>Stores a new style; the data gets its id.</summary>
        public StyleData Add(StyleData style)
        {
            // The INSERT yields no result set, so ExecuteScalar returns the value of the SELECT
            // after it. SCOPE_IDENTITY is cast to bigint so that unboxing to long succeeds. The
            // @id parameter is bound here but not used by this statement.
            style.Id = (long)Execute("INSERT INTO authoring_style_tbl (style_name, style_type, style_taglist, style_value, style_sample_value) VALUES (@name, @type, @taglist, @value, @sample); SELECT CAST(SCOPE_IDENTITY() AS bigint);", style);
            return style;
        }

        public StyleData Update(StyleData style)
        {
            // The value from ExecuteScalar is dropped, and the style is returned whether or not
            // any row had its id.
            Execute("UPDATE authoring_style_tbl SET style_name = @name, style_type = @type, style_taglist = @taglist, style_value = @value, style_sample_value = @sample WHERE style_id = @id;", style);
            return style;
        }

        public void Delete(long id)
        {
            // Only Id matters here. The other parameters take the values of a fresh StyleData,
            // which become empty strings after the null checks, and the DELETE does not read them.
            Execute("DELETE FROM authoring_style_tbl WHERE style_id = @id;", new StyleData { Id = id });
        }

        /// <summary>The page of styles the criteria selects; the criteria's paging gets the total count.</summary>
        public List<StyleData> GetList(StyleCriteria criteria)
        {
            var styles = new List<StyleData>();
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = connection.CreateCommand())
            {
                // The criteria writes the query into the command, using the table name and the
                // column map to turn its properties into column names.
                criteria.PopulateCommand(command, GetColumnMap(), StyleTable);
                connection.Open();
                // CloseConnection makes disposing the reader close the connection as well.
                using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        styles.Add(new StyleData
                        {
                            Id = EkFunctions.ReadDbLong(reader["style_id"]),
                            Name = EkFunctions.ReadDbString(reader["style_name"]),
                            TypeId = EkFunctions.ReadIntegerValue(reader["style_type"]),
                            Taglist = EkFunctions.ReadDbString(reader["style_taglist"]),
                            Value = EkFunctions.ReadDbString(reader["style_value"]),
                            SampleValue = EkFunctions.ReadDbString(reader["style_sample_value"])
                        });
                    }
                    // The second result set, when there is one, holds the total count in its first
                    // column. It is read only when the criteria has paging info to receive it;
                    // otherwise TotalRecords keeps its earlier value.
                    if (reader.NextResult() && reader.Read() && criteria.PagingInfo != null)
                    {
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            return styles;
        }

        /// <summary>Runs the statement with the style's values as its parameters; gives its first value.</summary>
        private object Execute(string sql, StyleData style)
        {
            using (var connection = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = connection.CreateCommand())
            {
                command.CommandText = sql;
                // Every statement gets all six parameters. Null strings are sent as empty strings,
                // so the text columns never receive NULL from this class.
                command.Parameters.Add(SqlDbParameter.SqlInParameter("id", style.Id, DbType.Int64, 8));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("name", style.Name ?? string.Empty, DbType.String, 50));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("type", style.TypeId, DbType.Int32, 4));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("taglist", style.Taglist ?? string.Empty, DbType.String, -1));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("value", style.Value ?? string.Empty, DbType.String, -1));
                command.Parameters.Add(SqlDbParameter.SqlInParameter("sample", style.SampleValue ?? string.Empty, DbType.String, -1));
                connection.Open();
                // Gives the first column of the first row of the first result set, or null when
                // the statement returns no rows.
                return command.ExecuteScalar();
            }
        }

        private static Dictionary<StyleProperty, string> GetColumnMap()
        {
            // A new map is built on each call, linking each criteria property to its column in
            // authoring_style_tbl.
            return new Dictionary<StyleProperty, string>
            {
                { StyleProperty.Id, "style_id" },
                { StyleProperty.Name, "style_name" },
                { StyleProperty.Type, "style_type" },
                { StyleProperty.Taglist, "style_taglist" },
                { StyleProperty.Value, "style_value" },
                { StyleProperty.SampleValue, "style_sample_value" }
            };
        }
    }
}
