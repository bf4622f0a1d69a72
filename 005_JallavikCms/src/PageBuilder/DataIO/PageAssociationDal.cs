/*
 * Keeps the rows that tie a page, in one language, to the objects it uses, and reads those rows
 * back. Update clears every row for a page and language, then inserts one row per object. GetList
 * hands the SQL building to the criteria object, using the property-to-column map, and reads the
 * matching rows plus a total count. Each public method opens its own connection, logs any
 * exception and rethrows it.
 */
namespace Jallavik.Cms.PageBuilder.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms;
    using Jallavik.Cms.Common;

    /// <summary>
    /// Table access for the association table named below; the base class supplies
    /// RequestInformation, whose connection string each method uses.
    /// </summary>
    internal class PageAssociationDal : Jallavik.Cms.DataIO.BaseBusinessDal
    {
        #region Constants

        private const string Table_PageAssociations = "page_to_object";

        #endregion

        #region Constructor

        public PageAssociationDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion

        #region Business Object Support

        /// <summary>
        /// Updates the database to match the specified data.
        /// </summary>
        /// <param name="pageId">Id of the page.</param>
        /// <param name="pageLanguage">Language of the page.</param>
        /// <param name="objects">Objects to associate with the page.</param>
        /// <remarks> All existing associations for the specified page id and language are removed.</remarks>
        public void Update(long pageId, int pageLanguage, List<ObjectData> objects)
        {
            List<PageAssociationData> pageAssociations = new List<PageAssociationData>();
            var columns = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // Both the delete and every insert run on this single open connection and
                        // reuse one command object.
                        connection.Open();
                        command.CommandType = CommandType.Text;

                        // remove page to object associations.
                        command.CommandText = string.Format("delete from {0} where page_id=@page_id and page_language=@page_language", Table_PageAssociations);
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@page_id", pageId, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@page_language", pageLanguage, DbType.Int32, 4));
                        // This runs before any insert, so an empty objects list leaves the page
                        // and language with no rows at all. A null list throws in the loop below
                        // only after this delete has already run.
                        command.ExecuteNonQuery();

                        // add page to object associations
                        command.CommandText = string.Format("insert into {0} (page_id, page_language, object_id, object_type, object_language) values (@page_id, @page_language, @object_id, @object_type, @object_language)", Table_PageAssociations);
                        // Each object gives one insert. No transaction wraps the delete and the
                        // inserts, so an exception here leaves the rows already deleted or
                        // inserted as they are.
                        foreach (var info in objects)
                        {
                            // The same command is reused, and @page_id and @page_language are
                            // already in its collection from the delete. Clearing first avoids
                            // adding a second parameter with the same name.
                            command.Parameters.Clear();
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@page_id", pageId, DbType.Int64, 8));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@page_language", pageLanguage, DbType.Int32, 4));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@object_id", info.ObjectId, DbType.Int64, 8));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@object_type", info.ObjectType, DbType.Int32, 4));
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("@object_language", info.ObjectLanguage, DbType.Int32, 4));
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
                // A bare throw keeps the original stack trace after the error is logged.
                throw;
            }
        }

        /// <summary>
        /// Populates a list of <see cref="PageAssociationData"/> objects matching the specified criteria.
        /// </summary>
        /// <param name="criteria">Criteria controlling which objects are returned.</param>
        /// <returns>List of objects, or an empty list if no matches were found.</returns>
        public List<PageAssociationData> GetList(Criteria<PageAssociationProperty> criteria)
        {
            List<PageAssociationData> associations = new List<PageAssociationData>();
            var columns = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The criteria builds the SQL from the column map and the table name. The
                        // reading below needs that SQL to return the matching rows first and then
                        // a single count as a second result.
                        criteria.PopulateCommand(command, columns, Table_PageAssociations);
                        connection.Open();

                        // With CloseConnection, disposing the reader also closes the connection
                        // opened just above.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                associations.Add(this.GetPageAssociationFromReader(reader));
                            }

                            // second result returns the total record count.
                            reader.NextResult();
                            reader.Read();
                            // The first column of the second result becomes the total record count
                            // in the criteria's paging info. For example, a page of 20 rows drawn
                            // from 135 matches sets TotalRecords to 135, not 20.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch (Exception e)
            {
                EkException.LogException(e);
                throw;
            }

            return associations;
        }

        #endregion

        #region Private Helpers

        /// <summary>
        /// Returns the database column name associated with the specified enumerated value.
        /// </summary>
        private Dictionary<PageAssociationProperty, string> GetColumnMap()
        {
            // A new dictionary is built on every call. Its values must match the real column
            // names, because the criteria puts them into the SQL.
            return new Dictionary<PageAssociationProperty, string>
            {
                { PageAssociationProperty.PageId, "page_id" },
                { PageAssociationProperty.PageLanguage, "page_language" },
                { PageAssociationProperty.ObjectId, "object_id" },
                { PageAssociationProperty.ObjectType, "object_type" },
                { PageAssociationProperty.ObjectLanguage, "object_language" }
            };
        }

        /// <summary>
        /// Gets a <see cref="PageAssociationData"/> object using the specified reader.
        /// </summary>
        private PageAssociationData GetPageAssociationFromReader(DbDataReader reader)
        {
            // Columns are read by name, so their order in the query does not matter. The whole
            // number stored in object_type is cast straight to the object-type enumeration.
            return new PageAssociationData
            {
                PageId = EkFunctions.ReadDbLong(reader["page_id"]),
                PageLanguage = EkFunctions.ReadDbWholeNumber(reader["page_language"]),
                ObjectId = EkFunctions.ReadDbLong(reader["object_id"]),
                ObjectType = (EkEnumeration.CMSObjectTypes)EkFunctions.ReadDbWholeNumber(reader["object_type"]),
                ObjectLanguage = EkFunctions.ReadDbWholeNumber(reader["object_language"])
            };
        }

        #endregion
    }
}
