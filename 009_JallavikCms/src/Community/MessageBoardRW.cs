/*
 * Reads and writes message board records for the community data layer, either with SQL text
 * against MessageBoard_tbl and MessageBoardView or through stored procedures and scalar functions.
 * Most methods open their own SqlConnection from the request's connection string. Row sets go
 * through GetDataFromReader, which maps the columns into MessageBoardData and sets delete,
 * moderation and approval flags from the caller's user id and admin flag. On moderated boards,
 * reads for non-admin callers combine approved rows with the caller's own pending rows, and
 * GetRowCount adds the two counts so that the paging totals match. Callers' PagingInfo and
 * MessageBoardData objects are changed in place as well as returned.
 */
#region usings
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community.Data;
#endregion

namespace Jallavik.Cms.Community
{
	/// <summary>
	/// Insert/Update/Delete on the MessageBoard table
	/// </summary>
	public class MessageBoardRW : CommunityDal
	{
		#region Member Variables
		/// <summary>
		/// Kept alongside the base class copy for its ConnectionString, which nearly every method
		/// here uses to build a fresh SqlConnection.
		/// </summary>
		private EkRequestInformation _requestInformation;

		// Orginal values used to improve performance
		int MessageId_Ordinal;
		int LanguageId_Ordinal;
		int ObjectId_Ordinal;
		int ObjectType_Ordinal;
		int DateCreated_Ordinal;
		int DateModified_Ordinal;
		int UserId_Ordinal;
		int MessageText_Ordinal;
		int Status_Ordinal;
		int FirstName_Ordinal;
		int LastName_Ordinal;
		int UserName_Ordinal;
		int DisplayName_Ordinal;
		int Avatar_Ordinal;
		int EmailAddress_Ordinal;
		int ReplyCount_Ordinal;
		int IsModerated_Ordinal;
		int PendingReplies_Ordinal;

		/// <summary>
		/// One entry per member row returned by GetGroupMembers; GroupName is copied from the group
		/// lookup, so it is the same in every entry of one list.
		/// </summary>
		public struct GroupMemberInfo
		{
			public string Email;
			public bool Disable_Messaging;
			public string GroupName;
		}

		#endregion

		#region Constructor
		/// <summary>
		/// The same request information goes to the base class, which supplies ExecSQL helpers, and
		/// to the local field used for connection strings.
		/// </summary>
		public MessageBoardRW(EkRequestInformation requestInformation)
			: base(requestInformation)
		{
			this._requestInformation = requestInformation;
		}
		#endregion

		#region Datalayer Methods

		/// <summary>
		/// Insert the record in the database and returns the message board record, throws data exception
		/// </summary>
		/// <param name="messageBoardData"></param>
		/// <returns> Message board row</returns>
		public MessageBoardData CreateMessageBoardRecord(MessageBoardData messageBoardData)
		{
			long returnID = 0;
			int objectType = 0;
			DateTime dateCreated;
			DateTime dateModified;
			String strSQL;
			SqlCommand command = null;

			try
			{
				if (messageBoardData == null)
				{
					throw new ArgumentNullException("messageBoardData");
				}

				// The new MessageID comes from GetTableMaxID and not from the database insert; a
				// result of 0 counts as failure and throws a DataException before anything is
				// written.
				returnID = GetTableMaxID("MessageBoard_tbl", 1);

				if ((returnID == 0))
				{
					throw (new System.Data.DataException(Errors.MessageBoard_InsertMsgId));
				}

				objectType = (int)messageBoardData.ObjectType;
				// Both timestamps come from DateTime.UtcNow, so a new row starts with created and
				// modified times in UTC at the moment of insert.
				dateCreated = DateTime.UtcNow;
				dateModified = DateTime.UtcNow;

				strSQL = "INSERT INTO MessageBoard_tbl" +
							 "(" +
							 "MessageID" +
							 ",objectId" +
							 ",ObjectType" +
							 ",datecreated" +
							 ",datemodified" +
							 ",LanguageId" +
							 ",userId" +
							 ",MessageText" +
							 ",Status" +
							 ",SiteID" +
							")" +
							"VALUES " +
							 "(" +
							 "@MessageID" +
							 ",@ObjectId" +
							 ",@ObjectType" +
							 ",@DateCreated" +
							 ",@DateModified" +
							 ",@LanguageId" +
							 ",@UserId" +
							 ",@MessageText" +
							 ",@Status" +
							 ",@SiteID" +
							")";

				// GetCommandInstance returns a command on a new, closed connection; it is opened
				// just before execution and closed again afterwards, and the finally block closes
				// it too if an exception left it open.
				command = GetCommandInstance();

				command.Parameters.Clear();

				command.Parameters.Add("@MessageID", System.Data.SqlDbType.BigInt, 8).Value = returnID;
				command.Parameters.Add("@Objectid",  System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.ObjectId;
				command.Parameters.Add("@ObjectType", System.Data.SqlDbType.Int, 4).Value = objectType;
				command.Parameters.Add("@DateCreated", System.Data.SqlDbType.DateTime, 8).Value = dateCreated;
				command.Parameters.Add("@DateModified", System.Data.SqlDbType.DateTime, 8).Value = dateModified;
				command.Parameters.Add("@LanguageId", System.Data.SqlDbType.Int, 4).Value = messageBoardData.LanguageId;
				command.Parameters.Add("@UserId", System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.UserId;
				// The text is passed through GetDbString with 2000 as its length argument, which
				// matches the NVarChar(2000) parameter size.
				command.Parameters.Add("@MessageText", System.Data.SqlDbType.NVarChar, 2000).Value = EkFunctions.GetDbString(messageBoardData.MessageText, 2000, true);
				command.Parameters.Add("@Status", System.Data.SqlDbType.VarChar, 1).Value = messageBoardData.Status;
				command.Parameters.Add("@SiteID", System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.SiteId;
				command.CommandText = strSQL;

				command.Connection.Open();
				command.ExecuteNonQuery();
				command.Connection.Close();

				// The id is written back onto the caller's own object, which is also the return
				// value, so the caller sees the new MessageId without reading anything back.
				messageBoardData.MessageId = returnID;
			}
			catch (DataException e)
			{
				throw e;
			}
			finally
			{
				// This also runs when the ArgumentNullException fires and command is still null;
				// CloseCommandObj does nothing for null.
				CloseCommandObj(command);
			}

			return messageBoardData;
		}

		/// <summary>
		/// Read data from the message board view
		/// </summary>
		/// <param name="argWhere"> Where condition</param>
		/// <param name="argOrderBy">Order By</param>
		/// <returns>Message Board Data</returns>
		public Collection<MessageBoardData> ReadMessageBoardData(string argWhere, string argOrderBy, PagingInfo paging, bool isModerated, long userId, bool isAdmin)
		{
			List<MessageBoardData> list_messageBoardData = null;
			DbDataReader dr = null;
			String sql = string.Empty;
			String whereClause = string.Empty;
			String orderByClause = string.Empty;
			string unionSql = string.Empty;
			string unionWhere = string.Empty;
			
			try
			{
				// An argWhere of "*" means no filter at all; any other value is taken as the body
				// of a WHERE clause without the keyword.
				if (argWhere != "*")
				{
					whereClause = " Where " + argWhere;
				}

				// Example: argWhere "ObjectId = 5", userId 7, moderated and not admin gives
				// whereClause " Where ObjectId = 5 and Status = 'A'" and unionWhere " Where
				// ObjectId = 5 and Status = 'P' and UserID = 7". With "*" both start from " Where
				// 1=1".
				if (isModerated && !isAdmin)
				{
					if (string.IsNullOrEmpty(whereClause))
					{
						whereClause = " Where 1=1";
					}
					unionWhere = whereClause + " and Status = 'P' and UserID = " + userId;
					whereClause += " and Status = 'A'";
				}

				if (!string.IsNullOrEmpty(argOrderBy))
				{
					orderByClause = " Order By " + argOrderBy;
				}
				
				// TotalRecords is set before either branch runs, from counts on MessageBoard_tbl
				// that use the same two where clauses, so it covers approved rows plus the
				// caller's pending rows.
				paging.TotalRecords = GetRowCount(whereClause, unionWhere);
				// With RecordsPerPage 0 the whole result is read in one query, with no paging.
				if (paging.RecordsPerPage == 0)
				{
					sql = "select MessageId" + 
								", UserId" +
								", LanguageId" +
								", ObjectId" +
								", ObjectType" +
								", DateCreated" +
								", DateModified" +
								", MessageText" +
								", UserName" +
								", FirstName" +
								", LastName" +
								", DisplayName" +
								", Avatar" +
								", EmailAddress" +
								", Status" +
								", ReplyCount" +
								", IsModerated" +
								", SiteId" +
								", PendingReplies" +
							" from MessageBoardView ";

					if (isModerated && !isAdmin)
					{
						// The union repeats the same select list with unionWhere. orderByClause is
						// appended after the union, so it sorts the combined rows.
						unionSql = " Union All " + sql + unionWhere;
					}

					sql = sql + whereClause + unionSql + orderByClause;
					 
					dr = base.ExecSQLReturnDR(sql);
					list_messageBoardData = GetDataFromReader(dr, userId, isAdmin);
				}
				//if the paging needs to be done in the database.
				else
				{
					// In the paged branch argWhere has no "Where" prefix and goes to
					// cms_MessageBoardPaging as @where. The approved filter and a UNION ALL over
					// the caller's pending rows are appended into that text. This branch tests
					// isModerated only, not isAdmin.
					if (isModerated)
					{
						unionWhere = argWhere + " and Status = 'P' and UserID = " + userId;
						unionSql = " Union All " +
						"SELECT MessageID, UserId,  DateModified,  DateCreated FROM dbo.MessageBoardView Where " + unionWhere;

						argWhere = argWhere + " and Status = 'A'" + unionSql;
					}

					// When TotalPages is 0 no query runs, and list_messageBoardData stays null
					// until it is replaced by an empty list below.
					if (paging.TotalPages > 0)
					{
						SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString);
						SqlCommand command = new SqlCommand();
						command.Connection = connection;
						command.CommandText = "cms_MessageBoardPaging";
						command.CommandType = CommandType.StoredProcedure;

						connection.Open();
						command.Parameters.Clear();
						command.Parameters.Add(new SqlParameter("@PageIndex", paging.CurrentPage.ToString()));
						command.Parameters.Add(new SqlParameter("@RecordsPerPage", paging.RecordsPerPage.ToString()));
						command.Parameters.Add(new SqlParameter("@where", argWhere));
						command.Parameters.Add(new SqlParameter("@orderBy", argOrderBy));
						// CloseConnection ties the connection's lifetime to dr, so CloseReader in
						// the finally block also closes this connection.
						dr = command.ExecuteReader(CommandBehavior.CloseConnection);
					
						list_messageBoardData = GetDataFromReader(dr, userId, isAdmin);
					}
				}

				// Callers always get a collection, possibly empty, and never null.
				if (list_messageBoardData == null)
				{
					list_messageBoardData = new List<MessageBoardData>();
				}

				return new Collection<MessageBoardData>(list_messageBoardData);
			}
			catch
			{
				throw;
			}
			finally
			{
				base.CloseReader(ref dr);
			}
		}

		/// <summary>
		/// Get Moderated Data
		/// </summary>
		/// <returns>Message Board Data</returns>
		public Collection<MessageBoardData> GetModeratedList(long objectId, int objectType, long userId, bool isAdmin, PagingInfo paging, int OrderBy)
		{
			List<MessageBoardData> list_messageBoardData = null;

			// A CurrentPage of 0 is set to 1 on the caller's PagingInfo before StartRow and EndRow
			// are read from it.
			if (paging.CurrentPage == 0)
			{
				paging.CurrentPage = 1;
			}

			int startRow = paging.StartRow;
			int endRow = paging.EndRow;

			// With no page size, a fixed window of rows 1 to 100000 is requested instead of a
			// page.
			if (paging.RecordsPerPage == 0)
			{
				startRow = 1;
				endRow = 100000;
			}
				
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				connection.Open();
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "cms_MessageBoardModerateSelect";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Clear();
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					command.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
					command.Parameters.Add("@StartRow", SqlDbType.Int).Value = startRow;
					command.Parameters.Add("@EndRow", SqlDbType.Int).Value = endRow;
					command.Parameters.Add("@OrderBy", SqlDbType.Int).Value = OrderBy;

					using (SqlDataReader dr = command.ExecuteReader())
					{
						// The first result set holds the message rows; userId and isAdmin only
						// drive the permission flags set in GetDataFromReader.
						list_messageBoardData = GetDataFromReader(dr, userId, isAdmin);

						// The procedure's second result set holds the total row count in its first
						// column. It is read only when paging is on; otherwise TotalRecords is
						// left as it was.
						if (paging.RecordsPerPage > 0)
						{
							if (dr.NextResult())
							{
								dr.Read();
								int totalRows = EkFunctions.ReadDbWholeNumber(dr[0], 0);
								paging.TotalRecords = totalRows;
							}
						}
					}
				}
			}

			if (list_messageBoardData == null)
			{
				list_messageBoardData = new List<MessageBoardData>();
			}

			return new Collection<MessageBoardData>(list_messageBoardData);
		}

		/// <summary>
		/// Builds the where clauses exactly as ReadMessageBoardData does, so the count equals the
		/// TotalRecords that method would set for the same arguments.
		/// </summary>
		public int GetRecordCount(string argWhere, bool isModerated, long userId, bool isAdmin)
		{
			String sql = string.Empty;
			String whereClause = string.Empty;
			String orderByClause = string.Empty;
			string unionSql = string.Empty;
			string unionWhere = string.Empty;
			int recordCount = 0;
			try
			{
				if (argWhere != "*")
				{
					whereClause = " Where " + argWhere;
				}

				if (isModerated && !isAdmin)
				{
					if (string.IsNullOrEmpty(whereClause))
					{
						whereClause = " Where 1=1";
					}
					unionWhere = whereClause + " and Status = 'P' and UserID = " + userId;
					whereClause += " and Status = 'A'";
				}

				recordCount = GetRowCount(whereClause, unionWhere);
			}
			catch
			{
				throw;
			}

			return recordCount;
		}

		/// <summary>
		/// Get Pending Data
		/// </summary>
		/// <returns>Message Board Data</returns>
		public Collection<MessageBoardData> GetPendingList(long objectId, int objectType, long userId, bool isAdmin, PagingInfo paging)
		{
			List<MessageBoardData> list_messageBoardData = null;

			if (paging.CurrentPage == 0)
			{
				paging.CurrentPage = 1;
			}

			int startRow = paging.StartRow;
			int endRow = paging.EndRow;

			if (paging.RecordsPerPage == 0)
			{
				startRow = 1;
				endRow = 100000;
			}

			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				connection.Open();
				using (SqlCommand command = connection.CreateCommand())
				{
					// Unlike the moderated list, this procedure gets no @UserId or @OrderBy. The
					// caller's id is used only to compute permission flags on the returned rows.
					command.CommandText = "cms_MessageBoardPendingList";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Clear();
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					command.Parameters.Add("@StartRow", SqlDbType.Int).Value = startRow;
					command.Parameters.Add("@EndRow", SqlDbType.Int).Value = endRow;

					using (SqlDataReader dr = command.ExecuteReader())
					{
						list_messageBoardData = GetDataFromReader(dr, userId, isAdmin);

						// As in GetModeratedList, the total count comes from a second result set
						// and is applied only when RecordsPerPage is above 0.
						if (paging.RecordsPerPage > 0)
						{
							if (dr.NextResult())
							{
								dr.Read();
								int totalRows = EkFunctions.ReadDbWholeNumber(dr[0], 0);
								paging.TotalRecords = totalRows;
							}
						}
					}
				}
			}

			if (list_messageBoardData == null)
			{
				list_messageBoardData = new List<MessageBoardData>();
			}

			return new Collection<MessageBoardData>(list_messageBoardData);
		}

		public List<MessageBoardData> GetList(MessageBoardCriteria criteria)
		{
			var list = new List<MessageBoardData>();
			// The column map converts criteria properties into MessageBoardView column names,
			// which PopulateCommand uses to build the query text and parameters.
			Dictionary<MessageboardProperty, string> columnMap = this.GetColumnMap();

			try
			{
				using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
				{
					using (SqlCommand command = connection.CreateCommand())
					{
						// The criteria object fills in the command text, type and parameters for
						// "messageboardview"; the connection is opened only after that.
						criteria.PopulateCommand(command, columnMap, "messageboardview");
						connection.Open();

						using (DbDataReader dr = command.ExecuteReader(CommandBehavior.CloseConnection))
						{
							while (dr.Read())
							{
								// These rows go through GetMessageBoardDataFromReader, so no
								// AllowDelete, AllowModeration or AllowApproval flags are set and
								// empty avatars are not replaced.
								list.Add(this.GetMessageBoardDataFromReader(dr));
							}

							// The command is expected to return a second result set whose first
							// column is the total count, stored on
							// criteria.PagingInfo.TotalRecords for paging.
							dr.NextResult();
							dr.Read();
							criteria.PagingInfo.TotalRecords = dr.GetInt32(0);
						}
					}
				}
			}
			catch
			{
				throw;
			}

			return list;
		}

		#region MessageBoard Data
		/// <summary>
		/// Update the record in the database and returns the message Row, throws data exception
		/// </summary>
		/// <param name="messageBoardData"></param>
		/// <returns> Message board row</returns>
		public MessageBoardData UpdateMessageBoardRow(MessageBoardData messageBoardData)
		{
			string strSQL = string.Empty;
			DateTime dateModified = DateTime.UtcNow;
			SqlCommand command = null;
			try
			{
				if (messageBoardData == null)
				{
					throw new ArgumentNullException("messageBoardData");
				}

				// Only DateModified is refreshed. DateCreated, LanguageId and SiteId are not in
				// the SET list and keep their stored values.
				dateModified = DateTime.UtcNow;
				String message = EkFunctions.GetDbString(messageBoardData.MessageText, 2000, true);

				// Every listed column is overwritten from messageBoardData, keyed by MessageId; an
				// id that matches no row updates nothing and raises no error.
				strSQL = "UPDATE MessageBoard_tbl " +
							" SET " +
							" MessageText = @MessageText,  " +
							" Userid = @userid,  " +
							" ObjectId = @Objectid,  " +
							" ObjectType = @ObjectType,  " +
							" DateModified= @DateModified,   " +
							" Status = @Status" +
							" WHERE MessageId = @MessageId";

				command = GetCommandInstance();
				command.Parameters.Clear();

				command.Parameters.Add("@MessageText", System.Data.SqlDbType.NVarChar, 2000).Value = message;
				command.Parameters.Add("@userid", System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.UserId;
				command.Parameters.Add("@Objectid", System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.ObjectId;
				command.Parameters.Add("@ObjectType", System.Data.SqlDbType.Int, 4).Value = messageBoardData.ObjectType;
				command.Parameters.Add("@DateModified", System.Data.SqlDbType.DateTime, 8).Value = dateModified;
				command.Parameters.Add("@Status", System.Data.SqlDbType.VarChar, 1).Value = messageBoardData.Status;
				command.Parameters.Add("@MessageId", System.Data.SqlDbType.BigInt, 8).Value = messageBoardData.MessageId;
				command.CommandText = strSQL;
				command.Connection.Open();
				
				command.ExecuteNonQuery();
				command.Connection.Close();
				// The new UTC modified time is written back onto the caller's object, which is
				// returned as the result.
				messageBoardData.DateModified = dateModified;
			}
			catch (DataException e)
			{
				throw e;
			}
			finally
			{
				CloseCommandObj(command);
			}
			return messageBoardData;
		}


		public List<MessageBoardData> ApproveMessageList(List<long> messageIdList)
		{
			List<MessageBoardData> list_messageBoardData = new List<MessageBoardData>();
			// The ids are joined into one comma-separated string. For example, [3, 8, 12] becomes
			// "3, 8, 12" and goes to the procedure as a single NVarChar value.
			string[] messageIdStringArray = messageIdList.ConvertAll(LongToString).ToArray();
			string messageIdString = string.Join(", ", messageIdStringArray);
			
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "cms_MessageBoardApprove";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add("@MessageIdList", SqlDbType.NVarChar).Value = messageIdString;
					connection.Open();
					using (SqlDataReader dr = command.ExecuteReader())
					{
						// The approved rows returned by the procedure are mapped with the current
						// request user and isAdmin true, so flags are computed as for an
						// administrator.
						list_messageBoardData = GetDataFromReader(dr, RequestInformation.UserId, true);
					}
				}
			}

			return list_messageBoardData;
		}

		/// <summary>
		/// Approves by board instead of by message id, handing the object id and type to
		/// cms_MessageBoardObjectApprove and mapping the returned rows with admin flags.
		/// </summary>
		public List<MessageBoardData> ApproveMessageList(long ObjectId, int ObjectType)
		{
			List<MessageBoardData> list_messageBoardData = new List<MessageBoardData>();
			
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "cms_MessageBoardObjectApprove";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add("@ObjectId", SqlDbType.NVarChar).Value = ObjectId;
					command.Parameters.Add("@ObjectType", SqlDbType.NVarChar).Value = ObjectType;
					connection.Open();

					using (SqlDataReader dr = command.ExecuteReader())
					{
						list_messageBoardData = GetDataFromReader(dr, RequestInformation.UserId, true);
					}
				}
			}

			return list_messageBoardData;
		}
		#endregion MessageBoard Data

		/// <summary>
		/// Delete record of  the given table based on where clause
		/// </summary>
		/// <param name="where"></param>
		public void DeleteMessageBoardRow(string where)
		{
			string strSQL = string.Empty;

			strSQL = "Delete from MessageBoard_tbl";
			// A null or empty where clause skips the statement entirely, so this method never
			// deletes every row in the table.
			if (!string.IsNullOrEmpty(where))
			{
				strSQL += " where " + where;
				this.ExecSQL(strSQL);
			}
		}

	
		/// <summary>
		/// Delete the given messages, throws data excpetion
		/// </summary>
		/// <param name="messageIdList"></param>
		public void DeleteMessageList(List<long> messageIdList)
		{
			// The ids are joined the same way as in ApproveMessageList, for example "3, 8, 12",
			// and sent as one string to cms_MessageBoardDelete.
			string[] messageIdStringArray = messageIdList.ConvertAll(LongToString).ToArray();
			string messageIdString = string.Join(", ", messageIdStringArray);

			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "cms_MessageBoardDelete";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add("@MessageIdList", SqlDbType.NVarChar).Value = messageIdString;
					connection.Open();
					command.ExecuteNonQuery();
				}
			}
		}
		/// <summary>
		/// throws data exception
		/// </summary>
		/// <param name="objectId"></param>
		public void EnableModeration(long objectId, int objectType)
		{
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					// Moderation is switched on for one board, identified by the object id plus
					// object type; DisableModeration below is the matching call to switch it off.
					command.CommandText = "cms_EnableMessageBoardModeration";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					connection.Open();
					command.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// throws data exception
		/// </summary>
		/// <param name="objectId"></param>
		public void DisableModeration(Int64 objectId, int objectType)
		{
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "cms_DisableMessageBoardModeration";
					command.CommandType = CommandType.StoredProcedure;
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					connection.Open();
					command.ExecuteNonQuery();
				}
			}
		}

		/// <summary>
		/// throws data exception
		/// </summary>
		/// <param name="objectId"></param>
		/// <returns></returns>
		public bool IsModerated(long objectId, int objectType)
		{
			bool isModerated = false;

			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "Select dbo.cms_IsMessageBoardModerated(@ObjectId,@ObjectType)";
					command.CommandType = CommandType.Text;
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					connection.Open();
					// The scalar function's single value is read as a bool for this board's object
					// id and type.
					isModerated = EkFunctions.ReadDbBool(command.ExecuteScalar());
				}
			}
			return isModerated;
		}

		public string GetUserEmailAddress(long userId)
		{
			// Returns the first email address column for the user, read through ReadDbString.
			string sql = "select email_address1  from dbo.users  where user_id = " + userId.ToString();
			return EkFunctions.ReadDbString(base.ExecSQLReturnValue(sql), true);
		}

		public UserData GetUserData(long userId)
		{
			DbDataReader dr = null;
			
			try
			{
				UserData user = new UserData();
				string sql = "select email_address1,  disable_messaging  from dbo.users  where user_id = " + userId.ToString();
				dr = base.ExecSQLReturnDR(sql);
				// When there is no user row, the result is an empty email with messaging not
				// disabled, instead of an exception.
				if (dr.HasRows)
				{
					dr.Read();
					user.Email = EkFunctions.ReadDbString(dr[0], false, false);
					user.IsDisableMessage = EkFunctions.ReadDbBool(dr[1], false);
				}
				else
				{
					user.Email = String.Empty;
					user.IsDisableMessage = false;
				}
				return user;
			}
			catch
			{
				throw;
			}
			finally
			{
				base.CloseReader(ref dr);
			}

		}

		public bool IsContentPrivate(long argContentId, int argContentLang)
		{
			// A row is matched by both content id and language; if there is no row, ReadDbBool's
			// default of false is returned.
			string sql = "select private_content  from dbo.content  where content_id = " + argContentId.ToString()
						   + "   and content_language = " + argContentLang.ToString();
			return EkFunctions.ReadDbBool(base.ExecSQLReturnValue(sql), false);
		}

		public bool IsUserProfilePrivate(long userId)
		{
			String strSql = String.Empty; 

			strSql = " select value_string    from dynamic_data_tbl    where definition_id = (select id from dynamic_definition_tbl where value_type = 9) and object_id = " + userId;
			// Only the exact stored string "1" counts as private; any other value gives false.
			if (EkFunctions.ReadDbString(base.ExecSQLReturnValue(strSql), true) == "1") 
			{ 
				return true; 
			}

			return false;
		}

		public bool IsGroupOpen(long groupId)
		{
			String strSql = String.Empty;

			strSql = " select group_enroll  from dbo.community_group_tbl  where group_id = " + groupId;

			// The group_enroll flag is read as a bool, and false is returned when no group row is
			// found.
			return EkFunctions.ReadDbBool(base.ExecSQLReturnValue(strSql), false);
		}

		/// <summary>
		/// GetGroupMembers function, returns email, messaging setting and group name of each member
		/// </summary>
		/// <param name="argGroupId"></param>
		/// <returns></returns>
		public List<GroupMemberInfo> GetGroupMembers(Int64 argGroupId)
		{
			string strSql = string.Empty;
			int argUserGroupId;
			string argGroupName;

			DbDataReader dr = null;

			List<GroupMemberInfo> list_GroupMemberInfo = new List<GroupMemberInfo>();

			try
			{
				// The first query turns the community group id into its user group id and name;
				// only the first returned row is read.
				strSql = " select usergroup_id, usergroup_name from usergroups inner join community_group_tbl "
								   + " on usergroups.community_group_id = community_group_tbl.group_id "
								   + " where community_group_id= " + argGroupId;

				dr = base.ExecSQLReturnDR(strSql);
				dr.Read();
				argUserGroupId = EkFunctions.ReadDbWholeNumber(dr[0], 0);
				argGroupName = EkFunctions.ReadDbString(dr.GetString(1), false, false);
				// The first reader is closed before dr is reused for the second query, and the
				// finally block closes whichever reader is still open.
				base.CloseReader(ref dr);

				// Members come from user_to_group_tbl joined to users, keeping only rows where
				// user_deleted is 0.
				strSql = " select u.email_address1,u.disable_messaging, u.user_id "
								   + " from user_to_group_tbl utg inner join users u "
								   + " on (u.user_id=utg.user_id and u.user_deleted=0) where usergroup_id=" + argUserGroupId;
				dr = base.ExecSQLReturnDR(strSql);

				while (dr.Read())
				{
					GroupMemberInfo temp;
					temp = new GroupMemberInfo();
					temp.Email = EkFunctions.ReadDbString(dr[0], false, false);
					temp.Disable_Messaging = EkFunctions.ReadDbBool(dr[1], false);
					// Every member entry gets the group name read from the first query.
					temp.GroupName = argGroupName;
					list_GroupMemberInfo.Add(temp);
				}
				return list_GroupMemberInfo;
			}
			catch
			{
				throw;
			}
			finally
			{
				base.CloseReader(ref dr);
			}
		}
		#endregion Datalayer Methods

		#region Private Methods

		private static EkEnumeration.MessageBoardObjectType GetMessageObjectType(int ObjectTypeInt)
		{
			EkEnumeration.MessageBoardObjectType objectType;
			// Only the four listed enum values are accepted; any other integer from the database
			// throws a DataException and stops the whole read.
			switch (ObjectTypeInt)
			{
				case (int)EkEnumeration.MessageBoardObjectType.Content:
					objectType = EkEnumeration.MessageBoardObjectType.Content;
					break;
				case (int)EkEnumeration.MessageBoardObjectType.User:
					objectType = EkEnumeration.MessageBoardObjectType.User;
					break;
				case (int)EkEnumeration.MessageBoardObjectType.Message:
					objectType = EkEnumeration.MessageBoardObjectType.Message;
					break;
				case (int)EkEnumeration.MessageBoardObjectType.Asset:
					objectType = EkEnumeration.MessageBoardObjectType.Asset;
					break;
				default:
					throw (new DataException(Errors.MessageBoard_ObjectType));
			}

			return objectType;
		}

		/// <summary>
		/// Returns data from reader
		/// </summary>
		/// <param name="objDR"></param>
		/// <returns></returns>
		private static List<MessageBoardData> GetDataFromReader(DbDataReader objDR, long callerUserId, bool isAdmin)
		{
			List<MessageBoardData> messageBoardDataList = new List<MessageBoardData>();
			// Reads every remaining row of the current result set, and returns an empty list when
			// there are none.
			while (objDR.Read())
			{
				MessageBoardData data = new MessageBoardData();
				int pendingReplyCount = 0;
				data.MessageId = EkFunctions.ReadDbLongNumber(objDR["messageid"], 0);
				data.UserId = EkFunctions.ReadDbLongNumber(objDR["userid"], 0);
				data.LanguageId = EkFunctions.ReadDbWholeNumber(objDR["languageid"], 0);
				data.ObjectId = EkFunctions.ReadDbLongNumber(objDR["objectid"], 0);
				data.ObjectType = GetMessageObjectType(EkFunctions.ReadDbWholeNumber(objDR["objecttype"], 0));
				// Both dates are cast directly, so these columns must come back non-null, unlike
				// the other columns, which fall back to defaults.
				data.DateCreated = (DateTime)objDR["datecreated"];
				data.DateModified = (DateTime)objDR["datemodified"];
				data.MessageText = EkFunctions.ReadDbString(objDR["messagetext"], false, false);
				data.UserName = EkFunctions.ReadDbString(objDR["username"], false, false);
				data.UserFirstName = EkFunctions.ReadDbString(objDR["firstname"], false, false);
				data.UserLastname = EkFunctions.ReadDbString(objDR["LastName"], false, false);
				data.DisplayName = EkFunctions.ReadDbString(objDR["displayname"], false, false);
				data.UserAvatar = EkFunctions.ReadDbString(objDR["Avatar"], false, false);
				data.UserEmailAddress = EkFunctions.ReadDbString(objDR["EmailAddress"], false, false);
				data.Status = EkFunctions.ReadDbString(objDR["Status"], false, false);
				data.ReplyCount = EkFunctions.ReadDbWholeNumber(objDR["replycount"], 0);
				data.IsModerated = EkFunctions.ReadDbBool(objDR["IsModerated"], false);
				data.SiteId = EkFunctions.ReadDbLong(objDR["siteid"], 0);
				pendingReplyCount = EkFunctions.ReadDbWholeNumber(objDR["PendingReplies"], 0);

				// An empty avatar is replaced by Errors.DefaultAvatarPath, so every row from this
				// mapper carries an avatar path.
				if (string.IsNullOrEmpty(data.UserAvatar))
				{
					data.UserAvatar = Errors.DefaultAvatarPath;
				}

				//Delete Permissions
				if (data.ObjectType == EkEnumeration.MessageBoardObjectType.Content)
				{
					if ((data.UserId == callerUserId) || isAdmin)
						data.AllowDelete = true;

					if (isAdmin)
						data.AllowModeration = true;
				}
				else if (data.ObjectType == EkEnumeration.MessageBoardObjectType.User)
				{
					if ((data.UserId == callerUserId) || isAdmin || data.ObjectId == callerUserId)
						data.AllowDelete = true;

					if (data.ObjectId == callerUserId)
						data.AllowModeration = true;
				}
				else if (data.ObjectType == EkEnumeration.MessageBoardObjectType.Message)
				{
					if ((data.UserId == callerUserId) || isAdmin)
						data.AllowDelete = true;

					if (isAdmin)
						data.AllowModeration = true;
				}
				else if (data.ObjectType == EkEnumeration.MessageBoardObjectType.Asset)
				{
					if ((data.UserId == callerUserId) || isAdmin)
						data.AllowDelete = true;

					if (isAdmin)
						data.AllowModeration = true;
				}

				// Status checking
				if (data.Status != "P" && data.Status != "A")
				{
					throw (new DataException(Errors.MessageBoard_UnknownStatus + data.Status));
				}

				// Approval is offered only for pending rows, and only to admin callers.
				if (data.Status == "P" & isAdmin)
				{
					data.AllowApproval = true;
				}

				// The pending reply count is copied only for callers who may moderate; for others
				// PendingReplies keeps its default.
				if (data.AllowModeration)
				{
					data.PendingReplies = pendingReplyCount;
				}

				messageBoardDataList.Add(data);
			}
			return messageBoardDataList;
		}

		/// <summary>
		/// Gets the count of the records in the table.
		/// </summary>
		/// <param name="argWhere">Where Clause including 'Where'</param>
		/// <returns></returns>
		private int GetRowCount(string argWhere, string argUnionWhere)
		{
			string baseSql = " select count(*) from dbo.MessageBoard_tbl ";
			string sql;
			int unionCount = 0;

			// argWhere already includes "Where". For example, " Where ObjectId = 5 and Status =
			// 'A'" counts the approved rows on object 5.
			sql = baseSql + argWhere;
			int rowCount = EkFunctions.ReadDbWholeNumber(base.ExecSQLReturnValue(sql), 0);

			// The union count is run only when a union clause exists. Example: 12 approved rows
			// plus 2 of the caller's pending rows gives 14.
			if (!string.IsNullOrEmpty(argUnionWhere))
			{
				sql = baseSql + argUnionWhere;
				unionCount = EkFunctions.ReadDbWholeNumber(base.ExecSQLReturnValue(sql), 0);
			}
			
			return rowCount + unionCount;
		}


		private SqlCommand GetCommandInstance()
		{
			// Each call creates a new, unopened connection. The caller opens it and passes the
			// command to CloseCommandObj when finished.
			SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString);
			SqlCommand command = new SqlCommand();
			command.Connection = connection;
			return command;
		}


		/// <summary>
		/// Cleans up the Command Object - closing connections, etc
		/// </summary>
		/// <param name="sqlCommand"></param>
		private void CloseCommandObj(SqlCommand sqlCommand)
		{
			if (sqlCommand != null)
			{
				// The connection is closed only if it is still open, so calling this after an
				// explicit Close is harmless; the command is then disposed.
				if (sqlCommand.Connection.State == System.Data.ConnectionState.Open)
				{
					sqlCommand.Connection.Close();
				}
				sqlCommand.Dispose();
			}
		}

		/// <summary>
		/// throws data exception
		/// </summary>
		/// <param name="objectId"></param>
		public bool IsSpam(long objectId, int objectType, long userId, string messageText, int spamControlType, int spamTimeSpan)
		{
			bool isSpam = false;

			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					// All six inputs go to one scalar function, and its result is read as a bool.
					command.CommandText = "Select dbo.cms_IsMessageBoardSpam(@ObjectId,@ObjectType,@UserId,@MessageText,@SpamControlType,@spamTimeSpan)";
					command.CommandType = CommandType.Text;
					command.Parameters.Add("@ObjectId", SqlDbType.BigInt).Value = objectId;
					command.Parameters.Add("@ObjectType", SqlDbType.Int).Value = objectType;
					command.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userId;
					command.Parameters.Add("@MessageText", SqlDbType.NVarChar).Value = messageText;
					command.Parameters.Add("@SpamControlType", SqlDbType.Int).Value = spamControlType;
					command.Parameters.Add("@spamTimeSpan", SqlDbType.Int).Value = spamTimeSpan;
					
					connection.Open();
					isSpam = EkFunctions.ReadDbBool(command.ExecuteScalar());
				}
			}
			return isSpam;
		}
		/// <summary>
		/// Get parent Object type and Object Id, messageId
		/// </summary>
		/// <param name="MessageId"></param>
		/// <returns></returns>
		public MessageBoardData GetParentObject(long MessageId)
		{
			MessageBoardData messageBoardData = new MessageBoardData();

			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					command.CommandText = "SELECT ObjectId, ObjectType FROM dbo.messageboardview WHERE messageid = @MessageId";
					command.CommandType = CommandType.Text;
					command.Parameters.Add("@MessageId", SqlDbType.BigInt).Value = MessageId;
					
					connection.Open();
					
					using (SqlDataReader reader = command.ExecuteReader())
					{
						// When no message matches, the returned object keeps its default ObjectId
						// and ObjectType.
						if (reader.Read())
						{
							messageBoardData.ObjectId = EkFunctions.ReadDbLongNumber(reader[0], 0);
							messageBoardData.ObjectType = GetMessageObjectType(EkFunctions.ReadIntegerValue(reader[1], 0));
						}
					}
				}
			}

			return messageBoardData;
		}

		private MessageBoardData GetDataFromReader(SqlDataReader reader)
		{
			MessageBoardData messageBoardData;
			messageBoardData = new MessageBoardData();
			
			// Reads columns by the positions cached in the ordinal fields, so GetOrdinal must have
			// run on a reader with the same columns first. Permission flags and PendingReplies are
			// not set here.
			messageBoardData.MessageId = EkFunctions.ReadDbLongNumber(reader[MessageId_Ordinal], 0);
			messageBoardData.UserId = EkFunctions.ReadDbLongNumber(reader[UserId_Ordinal], 0);
			messageBoardData.LanguageId = EkFunctions.ReadDbWholeNumber(reader[LanguageId_Ordinal], 0);
			messageBoardData.ObjectId = EkFunctions.ReadDbLongNumber(reader[ObjectId_Ordinal], 0);
			messageBoardData.ObjectType = GetMessageObjectType(EkFunctions.ReadDbWholeNumber(reader[ObjectType_Ordinal], 0));
			messageBoardData.DateCreated = EkFunctions.ReadDbDate(reader[DateCreated_Ordinal]);
			messageBoardData.DateModified = EkFunctions.ReadDbDate(reader[DateModified_Ordinal]);
			messageBoardData.MessageText = EkFunctions.ReadDbString(reader[MessageText_Ordinal], false, false);
			messageBoardData.UserName = EkFunctions.ReadDbString(reader[UserName_Ordinal], false, false);
			messageBoardData.UserFirstName = EkFunctions.ReadDbString(reader[FirstName_Ordinal], false, false);
			messageBoardData.UserLastname = EkFunctions.ReadDbString(reader[LastName_Ordinal], false, false);
			messageBoardData.DisplayName = EkFunctions.ReadDbString(reader[DisplayName_Ordinal], false, false);
			messageBoardData.UserAvatar = EkFunctions.ReadDbString(reader[Avatar_Ordinal], false, false);
			messageBoardData.UserEmailAddress = EkFunctions.ReadDbString(reader[EmailAddress_Ordinal], false, false);
			messageBoardData.Status = EkFunctions.ReadDbString(reader[Status_Ordinal], false, false);
			messageBoardData.ReplyCount = EkFunctions.ReadDbWholeNumber(reader[ReplyCount_Ordinal], 0);
			messageBoardData.IsModerated = EkFunctions.ReadDbBool(reader[IsModerated_Ordinal], false);

			return messageBoardData;
		}

		#region orginal Values - used to improve performance
		/// <summary>
		/// Looks up each column's position by name once per reader, so that later row reads can
		/// index by number instead of by name.
		/// </summary>
		private void GetOrdinal(SqlDataReader reader)
		{
			MessageId_Ordinal = reader.GetOrdinal("Messageid");
			LanguageId_Ordinal = reader.GetOrdinal("Languageid");
			ObjectId_Ordinal = reader.GetOrdinal("ObjectId");
			ObjectType_Ordinal = reader.GetOrdinal("ObjectType");
			DateCreated_Ordinal = reader.GetOrdinal("DateCreated");
			DateModified_Ordinal = reader.GetOrdinal("DateModified");
			UserId_Ordinal = reader.GetOrdinal("UserId");
			MessageText_Ordinal = reader.GetOrdinal("MessageText");
			Status_Ordinal = reader.GetOrdinal("Status");
			FirstName_Ordinal = reader.GetOrdinal("FirstName");
			LastName_Ordinal = reader.GetOrdinal("LastName");
			UserName_Ordinal = reader.GetOrdinal("UserName");
			DisplayName_Ordinal = reader.GetOrdinal("DisplayName");
			Avatar_Ordinal = reader.GetOrdinal("Avatar");
			EmailAddress_Ordinal = reader.GetOrdinal("EmailAddress");
			ReplyCount_Ordinal = reader.GetOrdinal("ReplyCount");
			IsModerated_Ordinal = reader.GetOrdinal("IsModerated");
			PendingReplies_Ordinal = reader.GetOrdinal("PendingReplies");

		}
		#endregion

		/// <summary>
		/// Checks to see if the given user is an administrator
		/// </summary>
		/// <returns>True if user is admin, false otherwise</returns>
		/// <exception cref="DataException">Could not look up information</exception>
		public bool IsUserAdmin(long userid)
		{
			bool isUserAdmin = false;
			using (SqlConnection connection = new SqlConnection(_requestInformation.ConnectionString))
			{
				using (SqlCommand command = connection.CreateCommand())
				{
					// CommandType is left at its default of Text, so the scalar function is called
					// through a select.
					command.CommandText = "select dbo.cms_IsAdmin(@UserId)";
					command.Parameters.Add("@UserId", SqlDbType.BigInt).Value = userid;

					connection.Open();

					isUserAdmin = EkFunctions.ReadDbBool(command.ExecuteScalar());
				}
			}
			return isUserAdmin;
		}

		/// <summary>
		/// Creates a Dictionary of criteria name to database column name
		/// </summary>
		/// <returns></returns>
		private Dictionary<MessageboardProperty, string> GetColumnMap()
		{
			// A new dictionary is built on each call. Keys are criteria properties and values are
			// MessageBoardView column names, used by GetList.
			return new Dictionary<MessageboardProperty, string>
			       	{
									{MessageboardProperty.DateCreated, "DateCreated"},
									{MessageboardProperty.DateModified, "DateModified"},
			       					{MessageboardProperty.DisplayName, "displayname"},
									{MessageboardProperty.PendingReplies, "PendingReplies"},
									{MessageboardProperty.IsModerated, "IsModerated"},
									{MessageboardProperty.LanguageId, "LanguageID"},
									{MessageboardProperty.MessageId, "MessageID"},
									{MessageboardProperty.ObjectId, "ObjectID"},
									{MessageboardProperty.ObjectType, "ObjectType"},
									{MessageboardProperty.ReplyCount, "ReplyCount"},
									{MessageboardProperty.Status, "Status"},
									{MessageboardProperty.UserId, "UserID"},
									{MessageboardProperty.UserName, "username"},
									{MessageboardProperty.MessageText, "MessageText"},
									{MessageboardProperty.UserFirstName, "firstname"},
									{MessageboardProperty.UserLastname, "lastname"},
									{MessageboardProperty.UserAvatar, "avatar"},
									{MessageboardProperty.UserEmailAddress, "emailaddress"},
									{MessageboardProperty.SiteId, "siteid"}
			       	};
		}

		/// <summary>
		/// Reads a MessageBoardData from the current row of the data reader
		/// </summary>
		/// <param name="reader">data reader provided by the database</param>
		/// <returns></returns>
		private MessageBoardData GetMessageBoardDataFromReader(DbDataReader reader)
		{
			// Unlike GetDataFromReader, this converts ObjectType with Enum.ToObject, without the
			// four-value check, always fills PendingReplies, and sets no permission flags.
			return new MessageBoardData
			       	{
			       		MessageId = EkFunctions.ReadDbLong(reader["MessageID"]),
			       		LanguageId = EkFunctions.ReadDbWholeNumber(reader["LanguageID"]),
			       		ObjectId = EkFunctions.ReadDbLong(reader["ObjectID"]),
			       		ObjectType = (EkEnumeration.MessageBoardObjectType) Enum.ToObject(typeof (EkEnumeration.MessageBoardObjectType), int.Parse(reader["ObjectType"].ToString())),
			       		DateCreated = EkFunctions.ReadDbDate(reader["DateCreated"]),
			       		DateModified = EkFunctions.ReadDbDate(reader["DateModified"]),
			       		UserId = EkFunctions.ReadDbLong(reader["UserID"]),
			       		MessageText = EkFunctions.ReadDbString(reader["MessageText"]),
			       		Status = EkFunctions.ReadDbString(reader["Status"]),
			       		UserFirstName = EkFunctions.ReadDbString(reader["firstname"]),
			       		UserLastname = EkFunctions.ReadDbString(reader["lastname"]),
			       		UserName = EkFunctions.ReadDbString(reader["username"]),
			       		DisplayName = EkFunctions.ReadDbString(reader["displayname"]),
			       		UserAvatar = EkFunctions.ReadDbString(reader["avatar"]),
			       		UserEmailAddress = EkFunctions.ReadDbString(reader["emailaddress"]),
			       		ReplyCount = EkFunctions.ReadDbWholeNumber(reader["ReplyCount"]),
			       		IsModerated = EkFunctions.ReadDbBool(reader["IsModerated"]),
			       		SiteId = EkFunctions.ReadDbLong(reader["siteid"], 0),
			       		PendingReplies = EkFunctions.ReadDbWholeNumber(reader["PendingReplies"])
			       	};
		}

		/// <summary>
		/// Used as the converter for List.ConvertAll when building the comma-separated id strings.
		/// </summary>
		private static string LongToString(long messageId)
		{
			return messageId.ToString();
		}
		#endregion Private Methods
	}
}
