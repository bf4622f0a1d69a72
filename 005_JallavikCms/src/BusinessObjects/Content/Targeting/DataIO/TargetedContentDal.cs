/*
 * Stores targeted content items (a name, a global flag and page layout data held as XML) through
 * SQL Server stored procedures and reads them back, one at a time with their segments or as a
 * page. Each public method opens and disposes its own connection from the request's connection
 * string and runs one command. Add and Update share the save procedure, and only Add reads the id
 * back. GetItem reads the item row from one result set and its segments from a second. The segment
 * columns there carry a Segment prefix, which is why this class maps segments with its own helper.
 * GetList pages through items and takes the total count from a trailing result set.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content.Targeting;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.PageBuilder;
using Jallavik.Cms.Search.Expressions;
using Newtonsoft.Json;
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.IO;
using System.Xml.Serialization;

namespace Jallavik.Cms.BusinessObjects.Content.Targeting.DataIO
{
    /// <summary>
    /// Holds no state of its own besides the request information given to the constructor.
    /// </summary>
    class TargetedContentDal : BaseBusinessDal
    {
        protected const string Proc_TargetedContent_Save = "cms_TargetedContent_Save";
        protected const string Proc_TargetedContent_Delete = "cms_TargetedContent_Delete";
        protected const string Proc_TargetedContent_GetItem = "cms_TargetedContent_GetItem";

        public TargetedContentDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Hides the base property with new; the getter forwards to the base value and the setter
        /// ignores whatever is assigned, so the request information stays what the constructor
        /// supplied.
        /// </summary>
        public new EkRequestInformation RequestInformation
        {
            get { return base.RequestInformation; }
            set { }
        }

        #region API
        /// <summary>
        /// Returns the stored id and also writes it onto targetedContentData, so both agree after
        /// the call.
        /// </summary>
        public long Add(TargetedContentData targetedContentData)
        {
            // The page data goes to the database as the XML from ToXML, and the string's length
            // sizes the pageData parameter so the whole document is sent.
            string xml = targetedContentData.PageData.ToXML();
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_TargetedContent_Save;
                    command.CommandType = CommandType.StoredProcedure;

                    // In/out, so the current id goes in and the saved id comes back in the same
                    // parameter.
                    command.Parameters.Add(SqlDbParameter.SqlInOutParameter("id", targetedContentData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("name", targetedContentData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("pageData", xml, DbType.String, xml.Length));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsGlobal", targetedContentData.IsGlobal, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                    // Only valid after the command has executed, when the output value has been
                    // filled in.
                    targetedContentData.Id = (long)command.Parameters["id"].Value;
                }
            }
            return targetedContentData.Id;
        }

        /// <summary>
        /// Same fields as Add, but the id is input only, so the object keeps its current Id.
        /// </summary>
        public void Update(TargetedContentData targetedContentData)
        {
            string xml = targetedContentData.PageData.ToXML();
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_TargetedContent_Save;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("id", targetedContentData.Id, DbType.Int64, 8));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("name", targetedContentData.Name, DbType.String, 100));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("pageData", xml, DbType.String, xml.Length));
                    command.Parameters.Add(SqlDbParameter.SqlInParameter("IsGlobal", targetedContentData.IsGlobal, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs the delete procedure for one targeted content id and reads nothing back.
        /// </summary>
        public void Delete(long id)
        {
            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_TargetedContent_Delete;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));

                    conn.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Returns null when the procedure gives no item row; otherwise returns the item with every
        /// segment row from the second result set added to its Segments.
        /// </summary>
        public TargetedContentData GetItem(long id)
        {
            TargetedContentData targetedContent = null;

            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand command = conn.CreateCommand())
                {
                    command.CommandText = Proc_TargetedContent_GetItem;
                    command.CommandType = CommandType.StoredProcedure;

                    command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, DbType.Int64, 8));

                    conn.Open();

                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        // The loop overwrites on each row, so if several rows came back the last
                        // one would win.
                        while (reader.Read())
                        {
                            targetedContent = GetTargetedContentFromReader(reader);
                        }

                        // Moves to the segment rows for the item, which use the prefixed column
                        // names read by GetSegmentFromReader.
                        reader.NextResult();

                        while (reader.Read())
                        {
                            targetedContent.Segments.Add(GetSegmentFromReader(reader));
                        }
                    }
                }
            }

            return targetedContent;
        }

        /// <summary>
        /// Fills criteria.PagingInfo.TotalRecords as well as returning the page, so the total must
        /// be read from the criteria after the call.
        /// </summary>
        public List<TargetedContentData> GetList(Criteria<TargetedContentProperty> criteria)
        {
            var targetedContents = new List<TargetedContentData>();
            var targetedContentColumnMap = GetTargetedContentColumnMap();

            using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (var command = conn.CreateCommand())
                {
                    // The criteria build the command, using the column map to turn
                    // TargetedContentProperty values into column names.
                    criteria.PopulateCommand(command, targetedContentColumnMap, "targeted_content");
                    conn.Open();

                    using (var reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            var targetContent = GetTargetedContentFromReader(reader);
                            targetedContents.Add(targetContent);
                        }

                        // The trailing result set is one row with the total match count, e.g. 20
                        // rows of 73 matches sets TotalRecords to 73.
                        reader.NextResult();
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }

            return targetedContents;
        }
        #endregion

        #region Helpers
        /// <summary>
        /// PageData is rebuilt with PageData.Restore from the text in the PageData column, the same
        /// column Add and Update fill with ToXML output.
        /// </summary>
        private TargetedContentData GetTargetedContentFromReader(DbDataReader reader)
        {
            TargetedContentData targetedContents = new TargetedContentData();
            targetedContents.Id = EkFunctions.ReadDbLong(reader["TargetContentId"]);
            targetedContents.Name = EkFunctions.ReadDbString(reader["Name"]);
            targetedContents.IsGlobal = EkFunctions.ReadDbBool(reader["IsGlobal"]);
            targetedContents.PageData = PageData.Restore(reader["PageData"].ToString());
            return targetedContents;
        }

        /// <summary>
        /// Reads the Segment-prefixed columns returned alongside an item, which lets segment
        /// columns sit apart from the item's own Name and IsGlobal.
        /// </summary>
        private SegmentData GetSegmentFromReader(DbDataReader reader)
        {
            SegmentData segment = new SegmentData();
            segment.Id = EkFunctions.ReadDbLong(reader["SegmentId"]);
            segment.Name = EkFunctions.ReadDbString(reader["SegmentName"]);
            // Rules come back from the JSON text in SegmentData, the same form in which segments
            // are stored.
            segment.Rules = JsonConvert.DeserializeObject<List<Jallavik.Cms.Content.Targeting.Rules.Rule>>(reader["SegmentData"].ToString());
            segment.IsGlobal = EkFunctions.ReadDbBool(reader["SegmentIsGlobal"]);
            return segment;
        }

        /// <summary>
        /// A fresh map per call; only these four properties can be named in criteria.
        /// </summary>
        private Dictionary<TargetedContentProperty, string> GetTargetedContentColumnMap()
        {
            return new Dictionary<TargetedContentProperty, string>
            {
                {TargetedContentProperty.Id, "TargetContentId"},
                {TargetedContentProperty.Name, "Name"},
                {TargetedContentProperty.IsGlobal, "IsGlobal"},
                {TargetedContentProperty.PageData, "PageData"}
            };
        }

        /// <summary>
        /// Builds the serializer from the runtime type, so a subclass of PageData is written with
        /// its own fields and root element.
        /// </summary>
        protected string SerializePageData(PageData pageData) {
            XmlSerializer serializer = new XmlSerializer(pageData.GetType());
            string xml = string.Empty;
            using (StringWriter writer = new StringWriter())
            {
                serializer.Serialize(writer, pageData);
                xml = writer.ToString();
            }
            return xml;
        }

        /// <summary>
        /// Uses a serializer for PageData itself; any failure is logged and then rethrown with a
        /// bare throw, which keeps the original stack trace for the caller.
        /// </summary>
        protected PageData DeserializePageData(string pageDataString)
        {
            try
            {
                XmlSerializer serializer = new XmlSerializer(typeof(PageData));
                PageData pageData = null;
                using (StringReader reader = new StringReader(pageDataString))
                {
                    pageData = (PageData)serializer.Deserialize(reader);
                }
                return pageData;
            }
            catch (Exception exc)
            {
                Instrumentation.Log.WriteError(exc);
                throw;
            }
        }
        #endregion
    }
}
