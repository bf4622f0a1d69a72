/*
 * Saves segments (a name, a global flag and a list of rules held as JSON) through SQL Server
 * stored procedures, deletes them, and reads pages of them back. Each public method opens its own
 * connection from the request's connection string, runs one command and disposes both before
 * returning. Add and Update call the same save procedure: Add passes the id in and out and writes
 * the stored value back onto the object, while Update sends it as input only. GetList lets the
 * criteria build the command, turns each row of the first result set into a segment, then reads a
 * second result set for the total count.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.Targeting;
using Jallavik.Cms.DataIO;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;

namespace Jallavik.Cms.BusinessObjects.Content.Targeting.DataIO
{
    /// <summary>
    /// Each call is independent and holds no connection between calls, so an instance only keeps
    /// the request information it is built with.
    /// </summary>
    class SegmentDal : BaseBusinessDal
    {
        /// <summary>
        /// Add and Update both go through the save procedure, and the id parameter's direction is
        /// what tells the two calls apart on this side.
        /// </summary>
        protected const string Proc_Segment_Save = "cms_Segment_Save";
        protected const string Proc_Segment_Delete = "cms_Segment_Delete";
        protected const string Proc_TargetedContent_DeleteSegments = "cms_targetedcontent_deletesegments";

        public SegmentDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #region API
        /// <summary>
        /// Passes zero for both the targeted content id and the ordinal, so callers that only need
        /// a standalone segment can skip them.
        /// </summary>
        public long Add(SegmentData segmentData)
        {
            return Add(segmentData, 0, 0);
        }

        /// <summary>
        /// Returns the id read back from the procedure and also sets it on segmentData, so the
        /// caller's object and the return value match.
        /// </summary>
        public long Add(SegmentData segmentData, long targetContentId, int ordinal)
        {
            // The rules are serialized once before the connection opens, and the string's length
            // then sizes the data parameter, so a long rule list is never cut short by a fixed
            // size.
            string json = segmentData.ToJson();
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_Segment_Save;
                    command.CommandType = CommandType.StoredProcedure;

                    // In/out, so the current Id goes in and the procedure's id comes back in the
                    // same parameter after execution.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("id", segmentData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("name", segmentData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("data", json, DbType.String, json.Length));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsGlobal", segmentData.IsGlobal, DbType.Boolean, 1));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("targetContentId", targetContentId, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("ordinal", ordinal, DbType.Int32, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                    // Read only after ExecuteNonQuery, since output values are not filled in until
                    // the command has run; the cast needs the procedure to return a non-null
                    // bigint.
                    segmentData.Id = (long)command.Parameters["id"].Value;
                }
            }
            return segmentData.Id;
        }

        /// <summary>
        /// Sends the same fields as Add, minus the targeted content link and ordinal, and leaves
        /// segmentData.Id untouched because id is input only.
        /// </summary>
        public void Update(SegmentData segmentData)
        {
            string json = segmentData.ToJson();
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_Segment_Save;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("id", segmentData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("name", segmentData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("data", json, DbType.String, json.Length));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsGlobal", segmentData.IsGlobal, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs the delete procedure for a single segment id; nothing is read back.
        /// </summary>
        public void Delete(long id)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_Segment_Delete;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Targets the segments attached to one targeted content item, keyed by that item's id
        /// rather than by segment id.
        /// </summary>
        public void DeleteTargetContentSegments(long targetContentId)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_TargetedContent_DeleteSegments;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("targetContentId", targetContentId, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Fills criteria.PagingInfo.TotalRecords as a side effect, so callers read the page from
        /// the return value and the overall count from the criteria.
        /// </summary>
        public List<SegmentData> GetList(Criteria<SegmentProperty> criteria)
        {
            var segments = new List<SegmentData>();
            var segmentColumnMap = GetSegmentColumnMap();

            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = conn.CreateCommand())
                {
                    // The criteria write the command text and parameters, with the column map
                    // turning each SegmentProperty into its column name.
                    criteria.PopulateCommand(command, segmentColumnMap, "segment");
                    conn.Open();
                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            var segment = GetSegmentFromReader(reader);
                            segments.Add(segment);
                        }

                        // The second result set holds one row with the total count, e.g. a page of
                        // 10 segments out of 45 matches sets TotalRecords to 45.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return segments;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// Reads the columns of the list query; Rules are rebuilt from the JSON in the data column,
        /// the same text that Add and Update store.
        /// </summary>
        private SegmentData GetSegmentFromReader(DbDataReader reader)
        {
            SegmentData segment = new SegmentData();
            segment.Id = EkFunctions.ReadDbLong(reader["SegmentId"]);
            segment.Name = EkFunctions.ReadDbString(reader["Name"]);
            segment.Rules = JsonConvert.DeserializeObject<List<Jallavik.Cms.Content.Targeting.Rules.Rule>>(reader["data"].ToString());
            segment.IsGlobal = EkFunctions.ReadDbBool(reader["IsGlobal"]);
            return segment;
        }

        /// <summary>
        /// A new dictionary is built on each call and only covers these four properties, so
        /// criteria can only refer to these.
        /// </summary>
        private Dictionary<SegmentProperty, string> GetSegmentColumnMap()
        {
            return new Dictionary<SegmentProperty, string>
            {
                {SegmentProperty.Id, "Id"},
                {SegmentProperty.Name, "Name"},
                {SegmentProperty.IsGlobal, "IsGlobal"},
                {SegmentProperty.Data, "Data"}
            };
        }
        #endregion
    }
}
