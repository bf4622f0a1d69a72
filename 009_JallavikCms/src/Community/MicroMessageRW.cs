/*
 * Reads and writes micro messages in SQL Server through ADO.NET, opening a new connection for each
 * call. Each list method runs a query or stored procedure and maps column positions once per
 * result set with CreateOrdinal. It builds one MicroMessageData per row through GetDataFromReader,
 * then reads the second result set, when present, as the total count for paging. GetComputedFields
 * sets AllowDelete on each row and keeps the last parent message's owner in instance fields, so an
 * instance carries state from row to row and from call to call. InsertData draws its id from
 * GetTableMaxID, and the remaining helpers each run one scalar SQL statement.
 */
namespace Jallavik.Cms.Community
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.SqlClient;
    using Cms.Common;
    using Jallavik.Cms.Community.Data;
    using User;

    /// <summary>
    /// Data Reader/Writer used to read and write micro message data.
    /// </summary>
    public class MicroMessageRW : CommunityDal
    {
        /// <summary>
        /// Column positions in the current result set, set by CreateOrdinal and read by
        /// GetDataFromReader. They only hold for the reader they were taken from.
        /// </summary>
        private int Id_Ordinal;
        private int ParentMessageId_Ordinal;
        private int DateCreated_Ordinal;
        private int DateModified_Ordinal;
        private int UserId_Ordinal;
        private int MessageText_Ordinal;
        private int FirstName_Ordinal;
        private int LastName_Ordinal;
        private int UserName_Ordinal;
        private int DisplayName_Ordinal;
        private int Avatar_Ordinal;
        private int EmailAddress_Ordinal;
        private int ReplyCount_Ordinal;
        private int SiteId_Ordinal;
        /// <summary>
        /// Supplies the connection string for every call and the settings GetTimeLapse uses.
        /// </summary>
        private EkRequestInformation _RequestInfo;
        /// <summary>
        /// Cached owner of the parent message named by _ParentMessageId, looked up again when a row
        /// has a different parent; zero means not yet looked up.
        /// </summary>
        private long _ParentUserId;
        /// <summary>
        /// Parent message whose owner is currently held in _ParentUserId.
        /// </summary>
        private long _ParentMessageId;
        public MicroMessageRW(EkRequestInformation requestInformation) : base(requestInformation)
        {
            this._RequestInfo = requestInformation;
        }
        /// <summary>
        /// Pages through MicroMessageView using the given criteria, and writes TotalRecords back
        /// into criteria.PagingInfo from the second result set. isAdmin and callerUserId only
        /// affect AllowDelete on each row.
        /// </summary>
        public List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria, bool isAdmin, long callerUserId)
        {
            var results = new List<MicroMessageData>();
            Dictionary<MicroMessageProperty, string> columnMap = this.GetColumnMap();

            // Changes the caller's PagingInfo in place, so the caller sees page 1 afterward.
            if (criteria.PagingInfo.CurrentPage == 0)
            {
                // Manual paging calculation
                criteria.PagingInfo.CurrentPage = 1;
            }

            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                // Builds the query text and its parameters against MicroMessageView, with
                // GetColumnMap turning MicroMessageProperty values into column names.
                criteria.PopulateCommand(cmd, columnMap, "MicroMessageView");
                string commandText = cmd.CommandText;
                cmd.CommandText = commandText;

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // mark column position 
                    if (reader.HasRows)
                    {
                        this.CreateOrdinal(reader);
                    }
                    while (reader.Read())
                    {
                        results.Add(this.GetDataFromReader(reader, isAdmin, callerUserId));
                    }
                    // The second result set holds a single row whose first column is the total
                    // count. ReadDbWholeNumber converts it for PagingInfo.
                    if (reader.NextResult())
                    {
                        reader.Read();
                        criteria.PagingInfo.TotalRecords = EkFunctions.ReadDbWholeNumber(reader.GetInt32(0));
                    }
                }
            }
            return results;
        }


        /// <summary>
        /// Searches messages through cms_MicroMessageSearchUser for userId on siteId. AllowDelete
        /// is worked out as for a non-admin whose id is userId.
        /// </summary>
        public List<MicroMessageData> GetSearchUserList(PagingInfo paging, string searchText, long siteId, long userId)
        {
            var results = new List<MicroMessageData>();

            // The page is forced to 1 before StartRow and EndRow are read from paging below.
            if (paging.CurrentPage == 0)
            {
                // Manual paging calculation
                paging.CurrentPage = 1;
            }

            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandText = "cms_MicroMessageSearchUser";
                cmd.Parameters.Add("@SearchText", System.Data.SqlDbType.NVarChar).Value = searchText;
                cmd.Parameters.Add("@UserId", System.Data.SqlDbType.BigInt).Value = userId;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = siteId;

                cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int).Value = paging.StartRow;
                cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int).Value = paging.EndRow;

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // mark column position 
                    if (reader.HasRows)
                    {
                        this.CreateOrdinal(reader);
                    }
                    while (reader.Read())
                    {
                        results.Add(this.GetDataFromReader(reader, false, userId));
                    }
                    if (reader.NextResult())
                    {
                        reader.Read();
                        paging.TotalRecords = EkFunctions.ReadDbWholeNumber(reader.GetInt32(0));
                    }
                }
            }
            return results;
        }

         /// <summary>
         /// Admin search with no user parameter. Every row is built with isAdmin true, so
         /// AllowDelete is always true and the zero caller id is never compared.
         /// </summary>
         public List<MicroMessageData> GetSearchAdminList(PagingInfo paging, string searchText, long siteId)
        {
            var results = new List<MicroMessageData>();

            if (paging.CurrentPage == 0)
            {
                // Manual paging calculation
                paging.CurrentPage = 1;
            }

            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandText = "cms_MicroMessageSearchAdmin";
                cmd.Parameters.Add("@SearchText", System.Data.SqlDbType.NVarChar).Value = searchText;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = siteId;

                cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int).Value = paging.StartRow;
                cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int).Value = paging.EndRow;

                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // mark column position 
                    if (reader.HasRows)
                    {
                        this.CreateOrdinal(reader);
                    }
                    while (reader.Read())
                    {
                        results.Add(this.GetDataFromReader(reader, true,0));
                    }
                    if (reader.NextResult())
                    {
                        reader.Read();
                        paging.TotalRecords = EkFunctions.ReadDbWholeNumber(reader.GetInt32(0));
                    }
                }
            }
            return results;
        }


        public List<MicroMessageData> GetUserMessageList( PagingInfo paging, long SiteId, long callerUserId){

            var results = new List<MicroMessageData>();

            if (paging.CurrentPage == 0)
            {
                // Manual paging calculation
                paging.CurrentPage = 1;
            }
            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                // get  user messages
                cmd.CommandText = "cms_GetMicroMessageUser";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                cmd.Parameters.Clear();
                cmd.Parameters.Add("@UserID", System.Data.SqlDbType.BigInt, 8).Value = callerUserId;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt, 8).Value = SiteId;
                cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int).Value = paging.StartRow;
                cmd.Parameters.Add("@EndRow", System.Data.SqlDbType.Int).Value = paging.EndRow;
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // mark column position 
                    if (reader.HasRows)
                    {
                        this.CreateOrdinal(reader);
                    }
                    while (reader.Read())
                    {
                        results.Add(this.GetDataFromReader(reader, false, callerUserId));
                    }
                    if (reader.NextResult())
                    {
                        reader.Read();
                        paging.TotalRecords = EkFunctions.ReadDbWholeNumber(reader.GetInt32(0));
                    }
                }
            }
            return results;
        }
        /// <summary>
        /// Lists colleague messages of UserId as seen by ViewerId. Delete rights are worked out for
        /// ViewerId, not for UserId.
        /// </summary>
        public List<MicroMessageData> GetColleagueMessageList( PagingInfo paging, long SiteId, long UserId, long ViewerId)
        {

            var results = new List<MicroMessageData>();

            if (paging.CurrentPage == 0)
            {
                // Manual paging calculation
                paging.CurrentPage = 1;
            }
            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            using (SqlCommand cmd = conn.CreateCommand())
            {
                conn.Open();
                // get colleague messages
                cmd.CommandText = "cms_GetMicroMessageColleagues";
                cmd.CommandType = System.Data.CommandType.StoredProcedure;

                cmd.Parameters.Clear();
                cmd.Parameters.Add("@UserID",SqlDbType.BigInt,8).Value = UserId;
                cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt, 8).Value = SiteId;
                cmd.Parameters.Add("@StartRow", System.Data.SqlDbType.Int).Value = paging.StartRow;
                cmd.Parameters.Add("@EndRow",System.Data.SqlDbType.Int).Value = paging.EndRow;
                // The viewer is sent alongside the user whose colleague messages are listed, so
                // the procedure receives both ids.
                cmd.Parameters.Add("@ViewerId",System.Data.SqlDbType.BigInt).Value = ViewerId;
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    // mark column position 
                    if (reader.HasRows)
                    {
                        this.CreateOrdinal(reader);
                    }
                    while (reader.Read())
                    {
                        // AllowDelete is computed against ViewerId. Example: for a reply under a
                        // parent owned by 7, viewer 7 may delete it, while viewer 9, who wrote
                        // neither message, may not.
                        results.Add(this.GetDataFromReader(reader, false, ViewerId));
                    }
                    if (reader.NextResult())
                    {
                        reader.Read();
                        paging.TotalRecords = EkFunctions.ReadDbWholeNumber(reader.GetInt32(0));
                    }
                }
            }
            return results;
        }
        /// <summary>
        /// Sets data.Id from GetTableMaxID on MicroMessage_tbl before inserting, so the caller's
        /// object carries the new id afterward. A zero id throws DataException, and nothing is
        /// written.
        /// </summary>
        public void InsertData(MicroMessageData data)
        {
            if (data == null)
            {
                throw new ArgumentNullException("MicroMessageData");
            }
            // The id is assigned to data even if the insert below then throws.
            data.Id = this.GetTableMaxID("MicroMessage_tbl", 1);
            if (data.Id == 0)
            {
                throw new DataException(Errors.MessageBoard_InsertMsgId);
            }
            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "cms_MicroMessageInsert";

                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@MessageID", System.Data.SqlDbType.BigInt, 8).Value = data.Id;
                    cmd.Parameters.Add("@ParentMessageId", System.Data.SqlDbType.BigInt, 8).Value = data.ParentMessageId;
                    cmd.Parameters.Add("@UserId", System.Data.SqlDbType.BigInt, 8).Value = data.UserId;
                    // NVarChar is given without a size, so SqlClient sizes the parameter from the
                    // string value.
                    cmd.Parameters.Add("@MessageText", System.Data.SqlDbType.NVarChar).Value = data.MessageText;
                    cmd.Parameters.Add("@SiteId", System.Data.SqlDbType.BigInt).Value = data.SiteId;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Rejects id zero with the MessageBoard_InsertMsgId error. Any other id, negative ones
        /// included, is passed to cms_MicroMessageDelete.
        /// </summary>
        public void DeleteData(long messageId)
        {
            if (messageId == 0)
            {
                throw new DataException(Errors.MessageBoard_InsertMsgId);
            }
            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                conn.Open();

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandType = System.Data.CommandType.StoredProcedure;
                    cmd.CommandText = "cms_MicroMessageDelete";
                    cmd.Parameters.Clear();
                    cmd.Parameters.Add("@MessageID", System.Data.SqlDbType.BigInt, 8).Value = messageId;
                    cmd.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Runs SQL Server's FULLTEXTSERVICEPROPERTY('IsFullTextInstalled') as a scalar query.
        /// ReadDbBool turns the returned value into a bool.
        /// </summary>
        public bool IsFullTextSearchInstalled()
        {
            bool installed ;
            using (SqlConnection conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                conn.Open();
                // https://msdn.microsoft.com/en-us/library/cc917678.aspx

                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "SELECT fulltextserviceproperty('isfulltextinstalled')";
                    installed = EkFunctions.ReadDbBool(cmd.ExecuteScalar());
                }
            }
            return installed;

        }

        #region Helper Methods

        #region GetDataFromReader

        /// <summary>
        /// Maps one row through the cached ordinals, derives TimeLapse from DateCreated, then sets
        /// AllowDelete through GetComputedFields. UserId and ParentMessageId must be read before
        /// that call because it depends on both.
        /// </summary>
        private MicroMessageData GetDataFromReader(SqlDataReader reader, bool isAdmin, long callerUserId)
        {
            var data = new MicroMessageData();
            data.UserId = EkFunctions.ReadDbLong(reader[this.UserId_Ordinal]);
            data.MessageText = EkFunctions.ReadDbString(reader[this.MessageText_Ordinal]);
            data.Id = EkFunctions.ReadDbLong(reader[this.Id_Ordinal]);

            data.DateCreated = EkFunctions.ReadDbDate(reader[this.DateCreated_Ordinal]);
            data.DateModified = EkFunctions.ReadDbDate(reader[this.DateModified_Ordinal]);
            data.UserFirstName = EkFunctions.ReadDbString(reader[this.FirstName_Ordinal]);
            data.UserLastname = EkFunctions.ReadDbString(reader[this.LastName_Ordinal]);
            data.UserName = EkFunctions.ReadDbString(reader[this.UserName_Ordinal]);
            data.DisplayName = EkFunctions.ReadDbString(reader[this.DisplayName_Ordinal]);
            data.UserAvatar = EkFunctions.ReadDbString(reader[this.Avatar_Ordinal]);
            data.UserEmailAddress = EkFunctions.ReadDbString(reader[this.EmailAddress_Ordinal]);
            // Uses the DateCreated value read above, so that assignment must stay before this one.
            data.TimeLapse = EkFunctions.GetTimeLapse(data.DateCreated, this._RequestInfo);
            data.ReplyCount = EkFunctions.ReadDbWholeNumber(reader[this.ReplyCount_Ordinal]);
            data.ParentMessageId = EkFunctions.ReadDbLong(reader[this.ParentMessageId_Ordinal]);
            this.GetComputedFields(data, isAdmin, callerUserId);

            return data;

        }

        #endregion

        #region CreateOrdinal

        /// <summary>
        /// Resolves every column name once per result set. GetOrdinal throws
        /// IndexOutOfRangeException for an absent name, so any query read through GetDataFromReader
        /// must return all of these columns, SiteID included.
        /// </summary>
        private void CreateOrdinal(SqlDataReader reader)
        {
            this.Id_Ordinal = reader.GetOrdinal("MessageId");
            this.ParentMessageId_Ordinal = reader.GetOrdinal("ParentMessageId");
            this.DateCreated_Ordinal = reader.GetOrdinal("DateCreated");
            this.DateModified_Ordinal = reader.GetOrdinal("DateModified");
            this.UserId_Ordinal = reader.GetOrdinal("UserId");
            this.MessageText_Ordinal = reader.GetOrdinal("MessageText");
            this.FirstName_Ordinal = reader.GetOrdinal("FirstName");
            this.LastName_Ordinal = reader.GetOrdinal("LastName");
            this.UserName_Ordinal = reader.GetOrdinal("UserName");
            this.DisplayName_Ordinal = reader.GetOrdinal("DisplayName");
            this.Avatar_Ordinal = reader.GetOrdinal("Avatar");
            this.EmailAddress_Ordinal = reader.GetOrdinal("EmailAddress");
            this.ReplyCount_Ordinal = reader.GetOrdinal("ReplyCount");
            this.SiteId_Ordinal = reader.GetOrdinal("SiteID");
        }

        #endregion

        /// <summary>
        /// Maps each MicroMessageProperty to its MicroMessageView column for PopulateCommand. It is
        /// built anew on each GetList call.
        /// </summary>
        private Dictionary<MicroMessageProperty, string> GetColumnMap()
        {
            Dictionary<MicroMessageProperty, string> result = new Dictionary<MicroMessageProperty, string>
                {
                    { MicroMessageProperty.Id, "MessageId" },
                    { MicroMessageProperty.ParentMessageId, "ParentMessageId" },
                    { MicroMessageProperty.DateCreated, "DateCreated" },
                    { MicroMessageProperty.DateModified, "DateModified" },
                    { MicroMessageProperty.UserId, "UserId" },
                    { MicroMessageProperty.MessageText, "MessageText" },
                    { MicroMessageProperty.FirstName, "FirstName" },
                    { MicroMessageProperty.LastName, "LastName" },
                    { MicroMessageProperty.UserName, "UserName" },
                    { MicroMessageProperty.DisplayName, "DisplayName" },
                    { MicroMessageProperty.Avatar, "Avatar" },
                    { MicroMessageProperty.EmailAddress, "EmailAddress" },
                    { MicroMessageProperty.ReplyCount, "ReplyCount" },
                    { MicroMessageProperty.SiteId, "SiteId" }
                };

            return result;
        }

        /// <summary>
        /// Grants delete rights in this order: admins, then the author of the message, then, for
        /// replies, the author of the parent message. In every other case AllowDelete is left
        /// untouched. Example: caller 5 reading a row with UserId 3 and ParentMessageId 100 owned
        /// by 5 fails the first two tests, the parent lookup returns 5, and AllowDelete becomes
        /// true.
        /// </summary>
        private void GetComputedFields(MicroMessageData data, bool isAdmin, long callerUserId)
        {
            if (isAdmin)
            {
                data.AllowDelete = true;
            }
            else if (data.UserId == callerUserId)
            {
                data.AllowDelete = true;
            }
            else if (data.ParentMessageId > 0)
            {
                // A parent owner found as zero, or cached for a different parent, is looked up
                // again.
                if (this._ParentUserId == 0 || this._ParentMessageId != data.ParentMessageId)
                {
                    // Consecutive replies to the same parent reuse one lookup. Because the cache
                    // lives on the instance, it also carries over into later list calls.
                    this._ParentMessageId = data.ParentMessageId;
                    this._ParentUserId = this.GetParentUserId(data.ParentMessageId);
                }
                if (this._ParentUserId == callerUserId)
                {
                    data.AllowDelete = true;
                }
            }

        }

        /// <summary>
        /// Returns the UserID stored for parentMessageId, read through ReadDbLong.
        /// GetComputedFields treats a zero result as not yet looked up, so it queries again for the
        /// next reply.
        /// </summary>
        public long GetParentUserId(long parentMessageId)
        {
            long userId = 0;
            using (var conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "Select UserID from dbo.MicroMessage_tbl where MessageID = @ParentMessageId";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add("@ParentMessageId", SqlDbType.BigInt).Value = parentMessageId;
                    conn.Open();
                    userId = EkFunctions.ReadDbLong(cmd.ExecuteScalar());
                }
            }
            return userId;
        }

        /// <summary>
        /// Asks the cms_IsMicroMessageSpam SQL function whether this message counts as spam for
        /// userId, passing the control type, time span and parent id unchanged. SqlClient binds the
        /// parameters by name, so their order in the SELECT and in the Add calls need not match.
        /// </summary>
        public bool IsSpam(long userId, string messageText, int spamControlType, int spamTimeSpan, long parentMessageId)
        {
            bool result;
            using (var conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "Select dbo.cms_IsMicroMessageSpam(@UserId,@messageText,@SpamTimeSpan,@SpamControlType,@ParentMessageId)";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
                    cmd.Parameters.Add("@MessageText", SqlDbType.NVarChar).Value = messageText;
                    cmd.Parameters.Add("@SpamControlType", SqlDbType.Int).Value = spamControlType;
                    cmd.Parameters.Add("@SpamTimeSpan", SqlDbType.Int).Value = spamTimeSpan;
                    cmd.Parameters.Add("@ParentMessageId", SqlDbType.BigInt).Value = parentMessageId;
                    conn.Open();
                    result = EkFunctions.ReadDbBool(cmd.ExecuteScalar());
                }
            }
            return result;
        }


        /// <summary>
        /// Returns the cms_CanViewActivityList result, read as a bool, for viewerId looking at
        /// userId's activity.
        /// </summary>
        public bool CanViewMicroMessages(  long userId, long viewerId)
        {
            bool result;
            using (var conn = new SqlConnection(this._RequestInfo.ConnectionString))
            {
                using (var cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "Select dbo.cms_CanViewActivityList(@UserId,@viewerId)";
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
                    cmd.Parameters.Add("@viewerId", SqlDbType.BigInt).Value = viewerId;
                    conn.Open();
                    result = EkFunctions.ReadDbBool(cmd.ExecuteScalar());
                }
            }
            return result;
        }
        #endregion
    }
}
