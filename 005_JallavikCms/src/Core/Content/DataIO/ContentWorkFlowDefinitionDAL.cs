/*
 * Saves, changes, removes and lists content workflow definition rows in SQL Server, using stored
 * procedures for writes and a criteria-built command for reads. Each public method opens its own
 * SqlConnection from the request's connection string, runs one command and disposes both, so no
 * connection or transaction is shared between calls. The same snake_case column names are used as
 * procedure parameters, read by GetDataFromReader and handed to the criteria through GetColumnMap.
 * Every failure is written to the LogWriter and then rethrown to the caller.
 */
namespace Jallavik.Cms.Core.Content.DataIO
{
    using global::System;
    using System = global::System;
    using global::System.Collections.Generic;
    using global::System.Data.Common;
    using global::System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Contracts.Common;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Instrumentation;
    
    /// <summary>
    /// Data access for content workflow definitions.
    /// </summary>
    public class ContentWorkflowDefinitionDAL : BaseBusinessDal, IContentWorkflowDefinitionDAL
    {
        /// <summary>
        /// Stored procedure names for the three write operations; GetList uses none of them, since
        /// the criteria object sets up its own command.
        /// </summary>
        private const string SqlProcAdd = "cms_ContentWorkflowDefinitionAdd";
        private const string SqlProcUpdate = "cms_ContentWorkflowDefinitionUpdate";
        private const string SqlProcDelete = "cms_ContentWorkflowDefinitionDelete";

        private string _connectionstring = string.Empty;
        /// <summary>
        /// Per-instance logger, used only in the catch blocks to record an exception before it is
        /// rethrown.
        /// </summary>
        private LogWriter LogWriter = new LogWriter();

        /// <summary>
        /// Being private, this constructor can't be called from other classes, so any other code
        /// must pass request information, which supplies the connection string for every call.
        /// </summary>
        private ContentWorkflowDefinitionDAL() : base(null)
        {
        }

        /// <summary>
        /// Creates a new DAL.
        /// </summary>
        /// <param name="requestInformation">
        /// The request information.
        /// </param>
        public ContentWorkflowDefinitionDAL(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Adds definition data for a content.
        /// </summary>
        /// <param name="definitionData">This is the content workflow definition data of a content asset.</param>
        public ContentWorkflowDefinitionData Add(ContentWorkflowDefinitionData definitionData)
        {
            try
            {
                // The connection is opened per call and disposed by the using block even when an
                // exception escapes.
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.CommandText = SqlProcAdd;

                        // The size is taken from the string itself, so a null VersionMap is left
                        // out of the parameter list, as Update does.
                        if (definitionData.VersionMap != null)
                        {
                            // The parameter size is the string's character count, so a VersionMap
                            // of "abc" is sent with size 3.
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("version_map", definitionData.VersionMap, System.Data.DbType.String,definitionData.VersionMap.Length));
                        }
                        // Sent as in-out so the procedure can write the definition id back into
                        // it; the current Id goes in as the starting value.
                        command.Parameters.Add(SqlDbParameter.SqlInOutParameter("definition_id", definitionData.Id, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("content_id", definitionData.ContentId, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("folder_id", definitionData.FolderId, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", definitionData.LanguageId, System.Data.DbType.Int32,4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("is_active", definitionData.IsActive, System.Data.DbType.Boolean,1));
                        command.ExecuteNonQuery();

                        // The id is read back only after ExecuteNonQuery has run; it is written
                        // onto the caller's own object, so the instance passed in and the one
                        // returned are the same.
                        definitionData.Id = (long)command.Parameters["definition_id"].Value;
                    }

                    connection.Close();
                }

                return definitionData;
            }
            catch (Exception excepion)
            {
                this.LogWriter.WriteError(excepion);
                // A bare throw rethrows the original exception with its stack trace after it has
                // been logged.
                throw;
            }            
        }
                
        /// <summary>
        /// Updates the content defintion data.
        /// </summary>
        /// <param name="definitionData">This is the content workflow definition data of a content asset.</param>
        public ContentWorkflowDefinitionData Update(ContentWorkflowDefinitionData definitionData)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.CommandText = SqlProcUpdate;

                        // Unlike Add, an empty string is also left out here, not only null.
                        if (!string.IsNullOrEmpty(definitionData.VersionMap))
                        {
                            command.Parameters.Add(SqlDbParameter.SqlInParameter("version_map", definitionData.VersionMap, System.Data.DbType.String,definitionData.VersionMap.Length));
                        }

                        // Here the id is a plain input that selects the row, and nothing is read
                        // back, so Update returns the instance it was given unchanged.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("definition_id", definitionData.Id, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("content_id", definitionData.ContentId, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("folder_id", definitionData.FolderId, System.Data.DbType.Int64,8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("language_id", definitionData.LanguageId, System.Data.DbType.Int32,4));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("is_active", definitionData.IsActive, System.Data.DbType.Boolean,1));
                        command.ExecuteNonQuery();
                    }

                    connection.Close();
                }

                return definitionData;
            }
            catch (Exception excepion)
            {
                this.LogWriter.WriteError(excepion);
                // Logged and rethrown, so the caller still sees the failure.
                throw;
            }         
        }

        /// <summary>
        /// Deletes the definition data for a content.
        /// </summary>
        /// <param name="definitionId">Definition Id of the content.</param>
        public void Delete(long definitionId)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.CommandText = SqlProcDelete;
                        // The id is the only value sent; the other fields of a definition play no
                        // part in deleting it.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("definition_id", definitionId, System.Data.DbType.Int64,8));
                        command.ExecuteNonQuery();
                    }

                    connection.Close();
                }
            }
            catch (Exception excepion)
            {
                this.LogWriter.WriteError(excepion);
                // Logged and rethrown, so the caller still sees the failure.
                throw;
            }            
        }

        /// <summary>
        /// Get Items by Criteria
        /// </summary>
        /// <param name="criteria">Criteria</param>
        public List<ContentWorkflowDefinitionData> GetList(ContentWorkflowDefinitionCriteria criteria)
        {
            List<ContentWorkflowDefinitionData> retData = new List<ContentWorkflowDefinitionData>();
            // Built before the try block, fresh on each call, so the criteria always receives the
            // full property-to-column mapping.
            Dictionary<ContentWorkflowDefinitionProperty, string> columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    connection.Open();
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The command, the column map and the table name are handed to the
                        // criteria, which sets up the command before it runs.
                        criteria.PopulateCommand(command, columnMap, "content_workflow_definition");
                        // CloseConnection makes disposing the reader close the connection as well.
                        using (DbDataReader reader = command.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            // The first result set holds one row per matching definition, each
                            // turned into a data object in the order the rows arrive.
                            while (reader.Read())
                            {
                                retData.Add(this.GetDataFromReader(reader));
                            }

                            // The command is expected to return a second result set whose first
                            // row and first column hold the total record count. For example, a
                            // page of 3 rows may come back while TotalRecords is set to 57.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }

                    connection.Close();
                }
            }
            catch (Exception excepion)
            {
                this.LogWriter.WriteError(excepion);
                throw;
            }

            // The list is empty, not null, when the first result set has no rows.
            return retData;
        }

        private ContentWorkflowDefinitionData GetDataFromReader(DbDataReader reader)
        {
            var returnAction = new ContentWorkflowDefinitionData();

            // These column names must match the ones in GetColumnMap, or filtering and reading
            // would refer to different columns.
            returnAction.Id = EkFunctions.ReadDbLong(reader["definition_id"]);
            returnAction.ContentId = EkFunctions.ReadDbLong(reader["content_id"]);
            returnAction.FolderId = EkFunctions.ReadDbLong(reader["folder_id"]);
            returnAction.LanguageId = EkFunctions.ReadIntegerValue(reader["language_id"],0);
            // Unlike the other columns, is_active is read by a direct cast with no helper, so a
            // database null in this column makes the cast throw.
            returnAction.IsActive = (bool)reader["is_active"];
            returnAction.VersionMap = EkFunctions.ReadDbString(reader["version_map"]);

            return returnAction;
        }

        private Dictionary<ContentWorkflowDefinitionProperty, string> GetColumnMap()
        {
            // Each ContentWorkflowDefinitionProperty value is mapped to one column, and a new
            // dictionary is built on every call.
            return new Dictionary<ContentWorkflowDefinitionProperty, string>
	        {
	            { ContentWorkflowDefinitionProperty.Id, "definition_id" },
	            { ContentWorkflowDefinitionProperty.IsActive, "is_active" },
	            { ContentWorkflowDefinitionProperty.ContentId, "content_id" },
	            { ContentWorkflowDefinitionProperty.FolderId, "folder_id" },
	            { ContentWorkflowDefinitionProperty.LanguageId, "language_id" },
	            { ContentWorkflowDefinitionProperty.VersionMap, "version_map" },
	        };
        }

    }
}
