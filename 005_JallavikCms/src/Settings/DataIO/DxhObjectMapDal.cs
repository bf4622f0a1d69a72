/*
 * Reads and writes two kinds of record in SQL Server. The first is a mapping between a source and
 * a target object definition, with its title, task id and workflow. The second is a link from a
 * CMS object, by type, id and language, to an external object id under a given mapping. Every
 * method opens its own connection and disposes it through using blocks. Paged list reads let a
 * criteria object build the command from a column map and then read rows plus a total count.
 * Writes call stored procedures, and only mapping Add and Update read an output id back onto the
 * object.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data;

using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Settings.DxH;


namespace Jallavik.Cms.Settings.DataIO
{
    public class DxhObjectMapDal : BaseBusinessDal
    {
        /// <summary>
        /// With no access modifier this constructor is private, so outside code must use the
        /// overload that supplies request information.
        /// </summary>
        DxhObjectMapDal() : base(null)
        {

        }

        public DxhObjectMapDal(EkRequestInformation requestInformation) : base(requestInformation)
        {

        }

        public List<DxHMappingData> GetList(DxHMappingCriteria criteria)
        {
            var retList = new List<DxHMappingData>();
            var responseColumnMap = this.GetColumnMap();

            try
            {
                using (var dbConn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var dbCmd = dbConn.CreateCommand())
                    {
                        // The criteria builds the command text and parameters from the column map
                        // for the given table, so it has to run before execution. Its PagingInfo
                        // receives the total count below.
                        criteria.PopulateCommand(dbCmd, responseColumnMap, "DxHMapping");
                        dbConn.Open();

                        // CloseConnection ties the connection's lifetime to the reader, so
                        // disposing the reader also closes the connection.
                        using (var reader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retList.Add(this.GetDataFromReader(reader));
                            }

                            // The count comes from a second result set with one row. For example,
                            // if a page of 20 is read from 75 matches, TotalRecords becomes 75. A
                            // missing count row makes GetInt32 throw.
                            reader.NextResult();
                            reader.Read(); // Read because results are only 1 record
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // A bare throw rethrows unchanged, so callers see the original exception and stack
                // trace.
                throw;
            }
            return retList;
        }

        /// <summary>
        /// Deletes the mapping with the given id
        /// </summary>
        public void Delete(long id)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_DeleteDxHMapping";
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@id", id, DbType.Int64, 8));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Adds the mapping
        /// </summary>
        public DxHMappingData Add(DxHMappingData dxhObjectMap)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_AddUpdateDxHMapping";
                    // Id is reset to 0 before it is bound, so any id the caller set is ignored.
                    // The value read back from @id after execution becomes the record's id.
                    dxhObjectMap.Id = 0;
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("@id", dxhObjectMap.Id, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@adapter", dxhObjectMap.Adapter, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@connection", dxhObjectMap.Connection, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@sourceObjectDefinitionId", dxhObjectMap.SourceObjectDefinitionId, DbType.String, 200));
                    // The size of the two definition parameters is the string length itself. A
                    // null SourceObjectDefinition or TargetObjectDefinition therefore throws
                    // NullReferenceException before any database work.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@sourceObjectDefinition", dxhObjectMap.SourceObjectDefinition, DbType.String, dxhObjectMap.SourceObjectDefinition.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@targetObjectDefinitionId", dxhObjectMap.TargetObjectDefinitionId, DbType.String, 200));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@targetObjectDefinition", dxhObjectMap.TargetObjectDefinition, DbType.String, dxhObjectMap.TargetObjectDefinition.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@mappingTaskId", dxhObjectMap.MappingTaskId, DbType.Guid, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@title", dxhObjectMap.Title, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@workflowId", dxhObjectMap.WorkflowId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@workflowname", dxhObjectMap.WorkflowName, DbType.String, 500));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                    // The output id is read only after ExecuteNonQuery, since the procedure sets
                    // it during execution.
                    dxhObjectMap.Id = Convert.ToInt64(cmd.Parameters["@id"].Value);
                }
            }
            return dxhObjectMap;
        }


        /// <summary>
        /// Updates the mapping
        /// </summary>
        public DxHMappingData Update(DxHMappingData dxhObjectMap)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_AddUpdateDxHMapping";
                    // Unlike Add, the caller's id is sent as is, and the same procedure is used.
                    // The value coming back in @id replaces the object's Id, so the returned
                    // object carries whatever id the procedure reports.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("@id", dxhObjectMap.Id, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@adapter", dxhObjectMap.Adapter, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@connection", dxhObjectMap.Connection, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@sourceObjectDefinitionId", dxhObjectMap.SourceObjectDefinitionId, DbType.String, 200));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@sourceObjectDefinition", dxhObjectMap.SourceObjectDefinition, DbType.String, dxhObjectMap.SourceObjectDefinition.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@targetObjectDefinitionId", dxhObjectMap.TargetObjectDefinitionId, DbType.String, 200));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@targetObjectDefinition", dxhObjectMap.TargetObjectDefinition, DbType.String, dxhObjectMap.TargetObjectDefinition.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@mappingTaskId", dxhObjectMap.MappingTaskId, DbType.Guid, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@title", dxhObjectMap.Title, DbType.String, 50));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@workflowId", dxhObjectMap.WorkflowId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@workflowname", dxhObjectMap.WorkflowName, DbType.String, 500));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                    dxhObjectMap.Id = Convert.ToInt64(cmd.Parameters["@Id"].Value);
                }
            }
            return dxhObjectMap;
        }

        /// <summary>
        /// Stores one link between a CMS object and an external object id under a mapping. No
        /// output is read, so the object is returned exactly as passed in.
        /// </summary>
        public DxHCmsMappingData SaveCmsMappings(DxHCmsMappingData dxhcmsMappingData)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_AddDxHCmsMapping";
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@mappingId", dxhcmsMappingData.MappingId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@objectType", dxhcmsMappingData.ObjectType, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@objectId", dxhcmsMappingData.ObjectId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@languageId", dxhcmsMappingData.LanguageId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@externalObjectId", dxhcmsMappingData.ExternalObjectId, DbType.String, 500));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            return dxhcmsMappingData;
        }

        /// <summary>
        /// The link to delete is picked by mapping id, object type, object id and language;
        /// ExternalObjectId plays no part in the match.
        /// </summary>
        public void DeleteCmsMappings(DxHCmsMappingData dxhcmsMappingData)
        {
            using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.CommandText = "cms_DeleteDxHCmsMapping";
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@mappingId", dxhcmsMappingData.MappingId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@objectType", dxhcmsMappingData.ObjectType, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@objectId", dxhcmsMappingData.ObjectId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@languageId", dxhcmsMappingData.LanguageId, DbType.Int64, 8));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns every link for one mapping, unpaged and without touching any criteria.
        /// </summary>
        public List<DxHCmsMappingData> GetCmsMappingList(long mapId)
        {
            var retList = new List<DxHCmsMappingData>();
            try
            {
                using (var conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var cmd = conn.CreateCommand())
                    {
                        // CommandType is left at its default of Text, so this parameterized SELECT
                        // runs directly rather than as a stored procedure. @mapId is bound as a
                        // parameter, not concatenated into the string.
                        cmd.CommandText = "SELECT MappingId,ObjectType,ObjectId, LanguageId, ExternalObjectId FROM DxHCmsMapping WHERE MappingId = @mapId";
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("@mapId", mapId, DbType.Int64, 8));
                        conn.Open();
                        using (var reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retList.Add(this.GetCmsDataFromReader(reader));
                            }
                            // By this point the loop has already returned false, so this extra
                            // Read finds no row and the list is unchanged.
                            reader.Read();
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            return retList;
        }

        /// <summary>
        /// Paged version of the link lookup. Its criteria chooses the filters, and it reports the
        /// total count through PagingInfo.
        /// </summary>
        public List<DxHCmsMappingData> GetCmsMappingList(DxHCmsMappingCriteria criteria)
        {
            var retList = new List<DxHCmsMappingData>();
            var responseColumnMap = this.GetCmsColumnMap();
            try
            {
                using (var dbConn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (var dbCmd = dbConn.CreateCommand())
                    {
                        // GetCmsColumnMap is used here, not GetColumnMap, because the criteria
                        // targets the link table's columns.
                        criteria.PopulateCommand(dbCmd, responseColumnMap, "DxHCmsMapping");
                        dbConn.Open();

                        using (var reader = dbCmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                retList.Add(this.GetCmsDataFromReader(reader));
                            }

                            // As in GetList, a second single-row result set must carry the total;
                            // 5 links on this page out of 40 overall sets TotalRecords to 40.
                            reader.NextResult();
                            reader.Read(); // Read because results are only 1 record
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
            return retList;
        }

        #region Private methods

        /// <summary>
        /// Each row is read by column name, so the query must return every column listed here.
        /// </summary>
        private DxHMappingData GetDataFromReader(DbDataReader reader)
        {
            var retData = new DxHMappingData();

            retData.Id = EkFunctions.ReadDbLong(reader["Id"]);
            retData.Adapter = EkFunctions.ReadDbString(reader["Adapter"]);
            retData.Connection = EkFunctions.ReadDbString(reader["Connection"]);
            retData.SourceObjectDefinitionId = EkFunctions.ReadDbString(reader["SourceObjectDefinitionId"]);
            retData.SourceObjectDefinition = EkFunctions.ReadDbString(reader["SourceObjectDefinition"]);
            retData.TargetObjectDefinitionId = EkFunctions.ReadDbString(reader["TargetObjectDefinitionId"]);
            retData.TargetObjectDefinition = EkFunctions.ReadDbString(reader["TargetObjectDefinition"]);
            // MappingTaskId is cast directly, so a NULL in that column throws InvalidCastException
            // rather than yielding an empty Guid.
            retData.MappingTaskId = (Guid)reader["MappingTaskId"];
            retData.Title = EkFunctions.ReadDbString(reader["Title"]);
            // The date column is DateCreated here, while the connection records use CreateDate and
            // ModifiedDate.
            retData.DateCreated = EkFunctions.ReadDbDate(reader["DateCreated"]);
            retData.WorkflowId = EkFunctions.ReadDbLong(reader["WorkFlowId"]);
            retData.WorkflowName = EkFunctions.ReadDbString(reader["WorkFlowName"]);
            return retData;
        }

        /// <summary>
        /// Shared by both link lookups, so the plain SELECT and the criteria-built query must both
        /// return these five columns.
        /// </summary>
        private DxHCmsMappingData GetCmsDataFromReader(DbDataReader reader)
        {
            var retData = new DxHCmsMappingData();

            retData.MappingId = EkFunctions.ReadDbLong(reader["MappingId"]);
            // Any stored integer is cast to the enum, including values that match no defined
            // member.
            retData.ObjectType = (EkEnumeration.CMSObjectTypes)(EkFunctions.ReadIntegerValue(reader["ObjectType"]));
            retData.ObjectId = EkFunctions.ReadDbLong(reader["ObjectId"]);
            retData.LanguageId = EkFunctions.ReadDbLong(reader["LanguageId"]);
            // ToString turns a NULL column into an empty string, because DBNull converts to
            // String.Empty.
            retData.ExternalObjectId = reader["ExternalObjectId"].ToString();
            return retData;
        }

        /// <summary>
        /// Pairs each mapping property with its column name for PopulateCommand. The workflow
        /// entries use the column spelling WorkFlowId and WorkFlowName, as the reader does.
        /// </summary>
        private Dictionary<DxhObjectMapProperty, string> GetColumnMap()
        {
            return new Dictionary<DxhObjectMapProperty, string>
            {
                {DxhObjectMapProperty.Id, "Id"},
                {DxhObjectMapProperty.Adapter, "Adapter"},
                {DxhObjectMapProperty.Connection, "Connection"},
                {DxhObjectMapProperty.SourceObjectDefinitionId, "SourceObjectDefinitionId" },
                {DxhObjectMapProperty.SourceObjectDefinition, "SourceObjectDefinition" },
                {DxhObjectMapProperty.TargetObjectDefinitionId, "TargetObjectDefinitionId" },
                {DxhObjectMapProperty.TargetObjectDefinition, "TargetObjectDefinition" },
                {DxhObjectMapProperty.MappingTaskId, "MappingTaskId" },
                {DxhObjectMapProperty.Title, "Title" },
                {DxhObjectMapProperty.DateCreated, "DateCreated" },
                {DxhObjectMapProperty.WorkflowId, "WorkFlowId" },
                {DxhObjectMapProperty.WorkFlowName, "WorkFlowName" }
            };
        }

        /// <summary>
        /// Column map for the link table, used only by the criteria-based GetCmsMappingList.
        /// </summary>
        private Dictionary<DxhCmsObjectMapProperty, string> GetCmsColumnMap()
        {
            return new Dictionary<DxhCmsObjectMapProperty, string>
            {
                {DxhCmsObjectMapProperty.MappingId, "MappingId"},
                {DxhCmsObjectMapProperty.ObjectType, "ObjectType"},
                {DxhCmsObjectMapProperty.ObjectId, "ObjectId"},
                {DxhCmsObjectMapProperty.LanguageId, "LanguageId" },
                {DxhCmsObjectMapProperty.ExternalObjectId, "ExternalObjectId" }
            };
        }

        #endregion
    }
}
