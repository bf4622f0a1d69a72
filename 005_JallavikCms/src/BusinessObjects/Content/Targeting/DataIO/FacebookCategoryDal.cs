/*
 * Stores and reads Facebook categories with SQL commands on a new SqlConnection for each call.
 * Add, Update and Delete all go through Execute, which binds every field of the category as a
 * parameter whether or not the statement uses it. GetList lets the criteria write the query
 * against the table and ColumnMap, then reads the rows and a second result holding the total
 * count.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.Targeting;
using Jallavik.Cms.DataIO;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.BusinessObjects.Content.Targeting.DataIO
{
    /// <summary>
    /// Data access for the Facebook categories of the likes targeting rule: one row of
    /// facebook_category (id, name, code, site_id, is_enabled) a category, every value a parameter.
    /// </summary>
    internal class FacebookCategoryDal : BaseBusinessDal
    {
        /// <summary>
        /// Table name handed to the criteria when it builds the list query.
        /// </summary>
        private const string Table = "facebook_category";

        public FacebookCategoryDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        public FacebookCategoryData Add(FacebookCategoryData category)
        {
            // The insert and the SCOPE_IDENTITY select run as one batch in one scope, so the id
            // returned is the one this insert generated. That id is written back into the object
            // that is returned.
            category.Id = Convert.ToInt64(this.Execute(
                "INSERT INTO facebook_category (name, code, site_id, is_enabled) VALUES (@name, @code, @siteId, @isEnabled); SELECT CAST(SCOPE_IDENTITY() AS bigint);",
                category, true));
            return category;
        }

        public FacebookCategoryData Update(FacebookCategoryData category)
        {
            this.Execute("UPDATE facebook_category SET name = @name, code = @code, site_id = @siteId, is_enabled = @isEnabled WHERE id = @id;", category, false);
            return category;
        }

        public void Delete(long id)
        {
            // Only @id is used by the delete; the other parameters are bound from the defaults of
            // a new FacebookCategoryData.
            this.Execute("DELETE FROM facebook_category WHERE id = @id;", new FacebookCategoryData { Id = id }, false);
        }

        /// <summary>
        /// One page of the categories the criteria select; the count of all of them goes into
        /// criteria.PagingInfo.TotalRecords.
        /// </summary>
        public List<FacebookCategoryData> GetList(Criteria<FacebookCategoryProperty> criteria)
        {
            var categories = new List<FacebookCategoryData>();
            using (var conn = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = conn.CreateCommand())
            {
                // The criteria fills in the command text and parameters, turning properties into
                // columns through ColumnMap.
                criteria.PopulateCommand(command, ColumnMap, Table);
                conn.Open();
                // CloseConnection closes the connection when the reader is disposed, ahead of the
                // using on conn.
                using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                {
                    while (reader.Read())
                    {
                        categories.Add(Read(reader));
                    }
                    // The second result set is read as one row whose first column is the total
                    // count. If it had no row, Read would return false and GetInt32 would throw.
                    reader.NextResult();
                    reader.Read();
                    criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                }
            }
            return categories;
        }

        /// <summary>
        /// Maps each property to its facebook_category column for the query the criteria builds.
        /// </summary>
        private static readonly Dictionary<FacebookCategoryProperty, string> ColumnMap = new Dictionary<FacebookCategoryProperty, string>
        {
            { FacebookCategoryProperty.Id, "id" },
            { FacebookCategoryProperty.Name, "name" },
            { FacebookCategoryProperty.Code, "code" },
            { FacebookCategoryProperty.SiteId, "site_id" },
            { FacebookCategoryProperty.IsEnabled, "is_enabled" }
        };

        /// <summary>
        /// id, site_id and the strings are read through the EkFunctions helpers, while is_enabled
        /// is converted directly.
        /// </summary>
        private static FacebookCategoryData Read(DbDataReader reader)
        {
            return new FacebookCategoryData
            {
                Id = EkFunctions.ReadDbLong(reader["id"]),
                Name = EkFunctions.ReadDbString(reader["name"]),
                Code = EkFunctions.ReadDbString(reader["code"]),
                SiteId = EkFunctions.ReadDbLong(reader["site_id"]),
                IsEnabled = Convert.ToBoolean(reader["is_enabled"])
            };
        }

        /// <summary>
        /// scalar picks ExecuteScalar, which returns the first column of the first row, over
        /// ExecuteNonQuery, which returns the affected row count boxed as object. Only Add passes
        /// true.
        /// </summary>
        private object Execute(string sql, FacebookCategoryData category, bool scalar)
        {
            using (var conn = new SqlConnection(RequestInformation.ConnectionString))
            using (var command = conn.CreateCommand())
            {
                command.CommandText = sql;
                command.Parameters.Add("@id", SqlDbType.BigInt).Value = category.Id;
                // A null Name or Code is bound as DBNull.Value so that the column gets SQL NULL.
                command.Parameters.Add("@name", SqlDbType.NVarChar, 255).Value = (object)category.Name ?? DBNull.Value;
                command.Parameters.Add("@code", SqlDbType.NVarChar, 255).Value = (object)category.Code ?? DBNull.Value;
                command.Parameters.Add("@siteId", SqlDbType.BigInt).Value = category.SiteId;
                command.Parameters.Add("@isEnabled", SqlDbType.Bit).Value = category.IsEnabled;
                conn.Open();
                return scalar ? command.ExecuteScalar() : command.ExecuteNonQuery();
            }
        }
    }
}
