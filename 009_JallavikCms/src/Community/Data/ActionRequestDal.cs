/*
 * Stores, reads and deletes community action requests (invitations) in SQL Server, mostly through
 * stored procedures, and applies the database side of accepting a friend or community group
 * invitation. Nearly every public method first checks that the Communities feature is licensed
 * and, when it is not, returns 0, null, an empty collection or nothing without touching the
 * database. Reads turn each row into a typed request through GetActionRequestFromReader, which
 * picks the concrete subtype from the row's RequestType column, while saving clones one template
 * request for each recipient row the save procedure returns. The two Accept methods open one
 * connection and one transaction and pass it to the transaction overloads of the delete and add
 * methods, so both steps commit together or roll back together. Most methods wrap a SqlException
 * in an ApplicationException carrying a community error message and hand it to
 * EkException.ThrowException.
 */
#pragma warning disable 1591

namespace Jallavik.Cms.Community.Data
{
    using Cms;
    using Cms.BusinessObjects;
    using Cms.Community;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO.LicenseManager;
    using Jallavik.Cms.Extensibility;
    using System;
    using System.Collections.Generic;
    using System.Collections.ObjectModel;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using System.Net;
    using System.Text;

    /// <summary>
    /// Provides persistence data access for action requests.
    /// </summary>
    public class ActionRequestDal<T> : CommunityDal where T : ActionRequest
    {
        #region Consts
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_DeleteActionRequest = "cms_DeleteActionRequest";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_SaveActionRequests = "cms_SaveActionRequests";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetActionRequestBy = "cms_GetActionRequest";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetActionRequestById = "cms_GetActionRequestById";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetActionRequests = "cms_GetActionRequests";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetActionRequestObjectIds = "cms_GetActionRequestObjectIds";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetActionRequestCount = "cms_GetActionRequestCount";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_AddFriend = "cms_addfriend";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_RegisterUserId = "cms_RegisterActionRequestUserId";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_DeleteUserActionRequests = "cms_DeleteAllUserActionRequests";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_DeleteActionRequestsForObject = "cms_DeleteAllActionRequestsForObject";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_GetCrossSentActionRequests = "cms_GetCrossSentActionRequests";
        /// <summary>
        /// Stored proc
        /// </summary>
        private const string Proc_AddUserToCommunityGroup = "cms_AddUserToCommunityGroup";
        #endregion

        #region Fields
        /// <summary>
        /// Cache for the community group strategies. It stays null until CommunityGroupStrategyList
        /// is first read, which loads it once per instance.
        /// </summary>
        private List<CommunityGroupStrategy> _communityGroupStrategyList;

        #endregion Fields

        /// <summary>
        /// Initializes a new instance of the ActionRequestDal class.
        /// </summary>
        public ActionRequestDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        #region Methods

        /// <summary>
        /// Persists an invitation.
        /// </summary>
        /// <returns>long. The id of the saved request, or 0 if none was saved.</returns>
        public long SaveActionRequest(T actionRequest)
        {
            // A single request is saved through the batch path by wrapping its one recipient in a
            // collection, so both paths share the same procedure call and row matching.
            ActionRecipientCollection recipients = new ActionRecipientCollection();
            recipients.Add(actionRequest.Recipient);
            Collection<T> savedRequests = SaveInvitations(actionRequest, recipients);
            // The list is empty when Communities is unlicensed or when no returned row matched the
            // recipient. Both cases report 0 rather than an id.
            if (savedRequests == null || savedRequests.Count == 0)
            {
                return 0;
            }
            else
            {
                // With one recipient at most one clone can be built, so the first entry holds the
                // new id.
                return savedRequests[0].Id;
            }
        }

        /// <summary>
        /// Save a group of invitations
        /// </summary>
        /// <param name="actionRequest">This is the invitation for one of the invited users. It will be cloned for all other users.</param>
        /// <param name="recipients">The users invited</param>
        /// <returns>A collection of action requests that were created.</returns>
        public Collection<T> SaveInvitations(T actionRequest, ActionRecipientCollection recipients)
        {
            // The template request supplies language, sender, type and object id for every
            // recipient, so it cannot be null.
            if (actionRequest == null)
            {
                throw new ArgumentNullException("invite");
            }
            // This collection is returned unchanged, and so empty, when the feature is unlicensed
            // or no row comes back.
            Collection<T> newRequests = new Collection<T>();

            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return newRequests;
            // Get the user lists
            string userEmails = string.Empty;
            string userIds = string.Empty;
            // Emails are passed unquoted here because they go into a procedure parameter, not into
            // SQL text. For example, recipients with UserId 5 and with UserId -1 and email a@x
            // give userIds "5" and userEmails "a@x".
            LoadEmailAndUserIdlist(recipients, ref userEmails, ref userIds, false);
            try
            {
                // The procedure's result rows are collected into a DataSet so the connection can
                // be closed before the rows are matched back to recipients.
                DataSet results = new DataSet();

                // The save uses its own connection and is not part of any caller's transaction.
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_SaveActionRequests;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("languageId", actionRequest.LanguageId, DbType.Int32, 4, ParameterDirection.Input));
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requesterUserId", actionRequest.SenderId, DbType.Int64, 8, ParameterDirection.Input));
                        // Both recipient lists are sent as comma-separated strings in parameters
                        // declared with a size of 1000.
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requesteeUserIdList", userIds, DbType.String, 1000, ParameterDirection.Input));
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requesteeEmailAddressList", userEmails, DbType.String, 1000, ParameterDirection.Input));
                        // The request type is taken from the template object itself, not from a
                        // separate argument.
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requestType", (int)actionRequest.GetObjectType(), DbType.Int32, 4, ParameterDirection.Input));
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", actionRequest.ObjectId, DbType.Int64, 8, ParameterDirection.Input));
                        con.Open();
                        // Setting the save command as the adapter's SelectCommand makes Fill run
                        // the procedure and capture the rows it returns.
                        using (DbDataAdapter da = Provider.CreateDataAdapter())
                        {
                            da.SelectCommand = cmd;
                            da.Fill(results);
                        }
                    }
                }
                // Each row in the first result table stands for one created request. Later tables,
                // if any, are ignored.
                if (results != null && results.Tables.Count > 0)
                {
                    foreach (DataRow row in results.Tables[0].Rows)
                    {
                        // A row is tied back to its recipient when the emails are equal and
                        // non-empty, or when the user ids are equal. Find returns the first such
                        // recipient, so duplicate recipients map every row to the first one. For
                        // example, a row with userId 5 and no email matches a recipient with
                        // UserId 5.
                        ActionRecipient recipient = recipients.Find(delegate(ActionRecipient match)
                        {
                            // A recipient with an empty email can only match on user id. This
                            // keeps blank emails from matching rows that also have a blank email.
                            return (!string.IsNullOrEmpty(match.Email) && match.Email == EkFunctions.ReadDbString(row["email"], true, false)) ||
                                   match.UserId == EkFunctions.ReadDbLongNumber(row["userId"], 0);
                        });
                        // Rows with no matching recipient are skipped, so the result can hold
                        // fewer requests than the procedure returned.
                        if (recipient != null)
                        {
                            // Each recipient gets its own copy so that setting Recipient and Id
                            // does not change the template or the other results.
                            T request = actionRequest.Clone() as T; // the request is cloned for each recipient.
                            request.Recipient = recipient;
                            // The new database id comes from the actionId column, or -1 when it is
                            // null.
                            request.Id = EkFunctions.ReadDbLongNumber(row["actionId"], -1);
                            // The request date is set to the current UTC time here rather than
                            // read back from the database.
                            request.SetRequestDateValue(DateTime.UtcNow);
                            newRequests.Add(request);
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                // If ThrowException returns instead of throwing, the method carries on and returns
                // whatever requests were built before the failure.
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorSaving, ex));
            }
            return newRequests;
        }

        /// <summary>
        /// Inserts a row into friend.
        /// </summary>
        public void AddFriend(long userId, long friendUserId, DbTransaction transaction)
        {
            try
            {
                // The command is built on the caller's connection and stored in the base Command
                // property. AcceptFriendInvitation relies on this so the insert joins its
                // transaction.
                using (Command = GetInitializedDBCommand(transaction.Connection))
                {
                    // SqlClient rejects a command on a connection with a pending local transaction
                    // unless the command is enlisted in it, so the transaction must be assigned
                    // before executing.
                    Command.Transaction = transaction;

                    Command.CommandText = Proc_AddFriend;
                    Command.CommandType = CommandType.StoredProcedure;

                    // friendUserId is sent as itemid and userId as userid, so the row links userId
                    // to friendUserId. AcceptFriendInvitation passes the requestee as userId and
                    // the sender as the friend.
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("itemid", friendUserId, DbType.Int64, 8, ParameterDirection.Input));
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("userid", userId, DbType.Int64, 8, ParameterDirection.Input));
                    // The adding user is recorded as the same userId sent in userid.
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("itemaddeduser", (Int64)userId, DbType.Int64, 8, ParameterDirection.Input));
                    // The local machine's host name from Dns.GetHostName is sent as siteAddress.
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000, ParameterDirection.Input));
                    Command.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                // Unlike most methods here, this catch takes every exception type, not only
                // SqlException, and wraps it.
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
        }
        /// <summary>
        /// Registers the user id to all invitations sent to emailaddress.
        /// </summary>
        public void RegisterUserId(string emailAddress, long newUserId)
        {
            try
            {

                // Runs on its own connection and commits on its own, outside any transaction.
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_RegisterUserId;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", newUserId, DbType.Int64, 8, ParameterDirection.Input));
                        // The email parameter is declared with a size of 50.
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("emailAddress", emailAddress, DbType.String, 50, ParameterDirection.Input));
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.ErrorUpdatingUserId, ex));
            }
        }

        /// <summary>
        /// Adds a user to a Community Group.
        /// </summary>
        /// <param name="groupId">Community Group id.</param>
        /// <param name="userId">UserId of the requestee.</param>
        /// <param name="transaction">transaction object.</param>
        public void AddUserToGroup(long groupId, long userId, DbTransaction transaction)
        {
            // add user to a community group.
            try
            {
                // Same pattern as AddFriend: the command runs on the caller's connection and must
                // be enlisted in its transaction to execute.
                using (Command = GetInitializedDBCommand(transaction.Connection))
                {
                    Command.Transaction = transaction;
                    Command.CommandText = Proc_AddUserToCommunityGroup;
                    Command.CommandType = CommandType.StoredProcedure;
                    // SqlInParameter is used here for input values, as in the read methods,
                    // instead of SqlCreateParameter with an explicit direction.
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("groupId", groupId, DbType.Int64, 8));
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("userId", userId, DbType.Int64, 8));

                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.ErrorUpdatingUserId, ex));
            }

        }

        /// <summary>
        /// Handles DB calls that happen when a request is accepted.
        /// </summary>
        public void AcceptFriendInvitation(long invitationId, long senderId, long requesteeUserId)
        {
            // Both start as null so the catch and finally blocks can tell how far setup got before
            // a failure.
            DbTransaction transaction = null;
            DbConnection connection = null;
            try
            {   //there are two stored procedures to call.
                connection = GetInitializedDBConnection();
                connection.Open();
                // One transaction spans the delete and the friend insert, so neither is kept
                // unless both succeed.
                transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
                // The transaction overload runs the delete only when Communities is licensed. When
                // it is not, the delete is skipped and AddFriend still runs in the transaction.
                DeleteActionRequest(invitationId, transaction);
                AddFriend(requesteeUserId, senderId, transaction);
                transaction.Commit();
            }
            catch
            {
                // The transaction is null when opening the connection or beginning the transaction
                // failed, and then there is nothing to roll back.
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                // A bare throw rethrows the original exception with its stack trace, after the
                // rollback.
                throw;
            }
            finally
            {
                if (connection != null)
                {
                    // The connection is disposed on success and on failure. It is created here, so
                    // this method owns it.
                    connection.Dispose();
                }
            }
        }
         /// <summary>
        /// Handles DB calls when community group request is accepted.
        /// </summary>
        public void AcceptGroupInvitation(long requesteeUserId, long groupId)
        {
            
            // Same transaction setup as AcceptFriendInvitation, with the group delete and group
            // add as the two steps.
            DbTransaction transaction = null;
            DbConnection connection = null;
            try
            {  
                connection = GetInitializedDBConnection();
                connection.Open();
                transaction = connection.BeginTransaction(IsolationLevel.ReadCommitted);
                
                // Deletes by group id, request type and requestee rather than by one invitation
                // id, so every group request for this user and group is matched by the procedure.
                DeleteActionRequests(groupId, ActionRequestType.CommunityGroupRequest, requesteeUserId, transaction);
                // The membership insert shares the transaction, so a failure here also undoes the
                // delete above.
                AddUserToGroup(groupId, requesteeUserId, transaction);

                transaction.Commit();
            }
            catch
            {
                if (transaction != null)
                {
                    transaction.Rollback();
                }
                throw;
            }
            finally
            {
                if (connection != null)
                {
                    connection.Dispose();
                }
            }
            // Strategies are notified only after the commit and after the connection is disposed.
            // The call is not reached when the catch rethrows.
            OnAfterAddUserToCommunityGroup(groupId, requesteeUserId);

        }

        /// <summary>
        /// Finds recipients who are existing users of the message board.
        /// Any recipient can already have a userid. So this lookup is to check if email addresses have a match in the users table.
        /// </summary>
        /// <param name="recipients">A collection of recipeints.</param>
        /// <returns>A collection of recipients.</returns>
        public ActionRecipientCollection LookupRecipientMatches(ActionRecipientCollection recipients, long senderId)
        {
            // Returned empty when Communities is unlicensed, or when no email or id is available
            // to look up.
            ActionRecipientCollection newRecipients = new ActionRecipientCollection();
            // only match if licensed.
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return newRecipients;           
            // Get the user lists
            string userEmails = string.Empty;
            string userIds = string.Empty;
            // Emails are quoted for direct use inside SQL text. Each one is wrapped in single
            // quotes and its own quotes are doubled, so O'Neil@x becomes 'O''Neil@x'.
            LoadEmailAndUserIdlist(recipients, ref userEmails, ref userIds, true);
            StringBuilder select = new StringBuilder();

            // Builds the WHERE fragment from the two lists. For example, emails "'a@x' " and ids
            // "5" give " email_address1 in('a@x' )  OR  user_id in (5) ".
            if (userEmails.Length > 0)
            {
                select.Append(" email_address1 in(");
                select.Append(userEmails);
                select.Append(") ");
            }
            if (userIds.Length > 0)
            {
                // OR is added only when the email clause already exists, so an id-only lookup
                // starts directly with user_id.
                if(select.Length > 0) 
                {
                    select.Append(" OR ");
                }
                select.Append(" user_id in (");
                select.Append(userIds);
                select.Append(") ");
            }

            // With neither list present there is nothing to match, so no query is run.
            if (select.Length == 0)
            {
                return newRecipients;
            }

            
            // Only users not marked deleted are read, and only those whose email or id is in the
            // built fragment. The fragment is placed in parentheses so its OR does not combine
            // with the deleted-user condition.
            string sqlUsers = string.Format(@"SELECT 
                             user_name
                            ,first_name
                            ,last_name
                            ,user_id
                            ,language
                            ,email_address1
                            ,disable_messaging
                            ,membership_user
                            ,display_name
                            ,avatar
                            FROM users 
                            WHERE 
                            (
                                user_deleted = 0 
                                AND user_id <> {1}
                            )
                            AND 
                            ( 
                                {2}
                            )",           
                            senderId,                           // {0}
                            999999999,                          // {1}
                            select.ToString());                 // {2}

            try
            {
                // ExecSQLReturnDR runs the text query and returns an open reader, which the using
                // block disposes.
                using (DbDataReader dr = ExecSQLReturnDR(sqlUsers))
                {
                    while (dr.Read())
                    {
                        // Recipients are rebuilt from the user table, so the email and id come
                        // from the stored user rather than from the input recipient.
                        ActionRecipient recipient = new ActionRecipient(dr["email_address1"].ToString());
                        // A null user_id reads as -1, the value LoadEmailAndUserIdlist treats as
                        // having no user id.
                        recipient.UserId = EkFunctions.ReadDbLongNumber(dr["user_id"], -1);
                        recipient.FirstName = dr["first_name"].ToString();
                        recipient.LastName = dr["last_name"].ToString();
                        recipient.DisplayName = dr["display_name"].ToString();
                        // A blank display name falls back to the first and last names. For
                        // example, John and Smith give "John Smith", and two blank names give a
                        // single space.
                        if (recipient.DisplayName.Trim() == "")
                        {
                            recipient.DisplayName = recipient.FirstName + " " + recipient.LastName;
                        }
                        recipient.Avatar = dr["avatar"].ToString();
                        // One recipient is added per matching user row. Input recipients with no
                        // matching user do not appear in the result.
                        newRecipients.Add(recipient);
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorFindingUserMatches, ex));
            }
            return newRecipients;
            
        }

        /// <summary>
        /// Retrieves an invitation by its ID
        /// </summary>
        /// <returns>ActionRequest object or null</returns>
        public T GetActionRequestById(long actionRequestId)
        {
            // T is constrained to ActionRequest, so default(T) is null. Null is returned when
            // unlicensed, when no row is found, or when the row's type does not produce a T.
            T request = default(T);
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return request;

            try
            {

                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetActionRequestById;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("InvitationId", actionRequestId, DbType.Int64, 8, ParameterDirection.Input));

                        con.Open();
                        // ExecuteReader needs the connection that was opened on the line above.
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            // Only the first row is read. Any further rows for the id are ignored.
                            if (reader.Read())
                            {
                                request = GetActionRequestFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return request;
        }

        /// <summary>
        /// Retrieves an invitation by the DB search dimensions.
        /// </summary>
        /// <returns>ActionRequest object or null</returns>
        public T GetActionRequest(long senderId, long recipientUserId, ActionRequestType type, long objectId)
        {
            // Searches by recipient user id and passes an empty email, which the private overload
            // does not use while the id is positive.
            return GetActionRequest(senderId, type, objectId, recipientUserId, string.Empty);
        }
        /// <summary>
        /// Retrieves an invitation by the DB search dimensions.
        /// </summary>
        /// <returns>ActionRequest object or null</returns>
        public T GetActionRequest(long senderId, string recipientEmail, ActionRequestType type, long objectId)
        {
            // Passes -1 as the user id so the private overload sends the email parameter instead.
            return GetActionRequest(senderId, type, objectId, -1, recipientEmail);
        }
        /// <summary>
        /// Returns a single action request
        /// </summary>
        private T GetActionRequest(long senderId, ActionRequestType type, long objectId, long recipientUserId, string recipientEmail)
        {
            // Stays null when unlicensed, when no row is found, or when the row's type does not
            // produce a T.
            T request = default(T);
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return request;

            try
            {
                
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetActionRequestBy;

                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requesterUserId", senderId, DbType.Int64, 8, ParameterDirection.Input));
                        // Only one recipient criterion is sent: the user id when it is positive,
                        // otherwise the email. A user id of 0 or -1 therefore searches by email.
                        if (recipientUserId > 0)
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserid", recipientUserId, DbType.Int64, 8));
                        }
                        else
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeEmailAddress", recipientEmail, DbType.String, 50));
                        }
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("requestType", (int)type, DbType.Int32, 4, ParameterDirection.Input));
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("objectId", objectId, DbType.Int64, 8, ParameterDirection.Input));

                        con.Open();
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            // Only the first matching row is turned into a request.
                            if (reader.Read())
                            {
                                request = GetActionRequestFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return request;
        }

        /// <summary>
        /// Gets the total number of requests for the request type.
        /// </summary>
        /// <returns>A total request count.</returns>
        public int GetActionRequestTotal(ActionRequestSearchRequest searchRequest)
        {
            // Stays 0 when the feature is unlicensed.
            int count = 0;
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return count;

            try
            {
                using (DbConnection con = GetInitializedDBConnection())
                {
                    // Uses the base class's connection and command helpers rather than a direct
                    // SqlConnection. The command is stored in the shared Command property.
                    using (Command = GetInitializedDBCommand(con))
                    {
                        Command.CommandText = Proc_GetActionRequestCount;
                        Command.CommandType = CommandType.StoredProcedure;
                        // As in the other searches, a positive RecipientUserId filters by id, and
                        // any other value filters by RecipientEmailAddress.
                        if (searchRequest.RecipientUserId > 0)
                        {
                            Command.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserId", searchRequest.RecipientUserId, DbType.Int64, 8));
                        }
                        else
                        {
                            Command.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeEmailAddress", searchRequest.RecipientEmailAddress, DbType.String, 50));
                        }
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("requesterUserId", searchRequest.SenderId, DbType.Int64, 8));
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", (int)searchRequest.Type, DbType.Int32, 4));
                        Command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", searchRequest.ObjectId, DbType.Int64, 8));
                        con.Open();
                        // The unboxing cast requires the procedure to return a non-null Int32. Any
                        // other result raises an exception that the SqlException handler does not
                        // catch.
                        count = (int)Command.ExecuteScalar();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return count;
        }
        /// <summary>
        /// Gets a collection of action requests based upon the query and sort specified.
        /// </summary>
        /// <param name="searchRequest"></param>
        /// <returns>A colleciton of action requests.</returns>
        public Collection<T> GetActionRequests(ActionRequestSearchRequest searchRequest)
        {
            Collection<T> requests = new Collection<T>();
            // TotalRequests is reset before the license check, so an unlicensed call also reports
            // zero.
            searchRequest.TotalRequests = 0;
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return requests;

            try
            {
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetActionRequests;
                        cmd.CommandType = CommandType.StoredProcedure;
                        if (searchRequest.RecipientUserId > 0)
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserId", searchRequest.RecipientUserId, DbType.Int64, 8));
                        }
                        else
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeEmailAddress", searchRequest.RecipientEmailAddress, DbType.String, 50));
                        }
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesterUserId", searchRequest.SenderId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", (int)searchRequest.Type, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", searchRequest.ObjectId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageIndex", searchRequest.PageIndex, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageSize", searchRequest.PageSize, DbType.Int32, 4));
                        // totalRecords is an output parameter. Its starting value is the 0 set
                        // above.
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("totalRecords", searchRequest.TotalRequests, DbType.Int32, 4));
                        con.Open();
                        // The reader is disposed before totalRecords is read. SqlClient fills
                        // output parameters only once the reader is closed.
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Rows are added in the order the procedure returns them, which
                                // sets the sort and the page.
                                T request = GetActionRequestFromReader(reader);
                                requests.Add(request);
                            }
                        }
                        // When the procedure leaves the total null, the number of rows on this
                        // page is used instead. For example, 7 rows with a null total give
                        // TotalRequests 7.
                        if (cmd.Parameters["totalRecords"].Value == DBNull.Value)
                        {
                            searchRequest.TotalRequests = requests.Count;
                        }
                        else
                        {
                            // Otherwise the procedure's total is used, which can be larger than
                            // the page returned.
                            searchRequest.TotalRequests = (int)cmd.Parameters["totalRecords"].Value;
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return requests;
        }

        /// <summary>
        /// Gets a collection of objects that have invitation requests.
        /// 
        /// Returns one record per object. There could be many requests associated with an object.
        /// </summary>
        /// <param name="searchRequest">A collection of parameters to filter the results.</param> 
        /// <returns>Collection of objects which should be converted to ActionRequest qualified objects.</returns> 
        public Collection<long> GetActionRequestObjectIds(ActionRequestSearchRequest searchRequest)
        {
            Collection<long> requests = new Collection<long>();
            // Reset first so the caller sees zero when unlicensed or when nothing is found.
            searchRequest.TotalRequests = 0;
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return requests;

            try
            {
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetActionRequestObjectIds;
                        cmd.CommandType = CommandType.StoredProcedure;
                        if (searchRequest.RecipientUserId > 0)
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserId", searchRequest.RecipientUserId, DbType.Int64, 8));
                        }
                        else
                        {
                            cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeEmailAddress", searchRequest.RecipientEmailAddress, DbType.String, 50));
                        }
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesterUserId", searchRequest.SenderId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", (int)searchRequest.Type, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", searchRequest.ObjectId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageIndex", searchRequest.PageIndex, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("pageSize", searchRequest.PageSize, DbType.Int32, 4));
                        // Output total, read after the reader closes, with the same null fallback
                        // as GetActionRequests.
                        cmd.Parameters.Add(SqlDbParameter.SqlOutParameter("totalRecords", searchRequest.TotalRequests, DbType.Int32, 4));
                        con.Open();
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Reads the object id from the second column (ordinal 1) as a
                                // 64-bit integer. The first column is not read.
                                requests.Add(reader.GetInt64(1));
                            }
                        }
                        // A null total falls back to the number of ids read on this page.
                        if (cmd.Parameters["totalRecords"].Value == DBNull.Value)
                        {
                            searchRequest.TotalRequests = requests.Count;
                        }
                        else
                        {
                            searchRequest.TotalRequests = (int)cmd.Parameters["totalRecords"].Value;
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return requests;
        }

        /// <summary>
        /// Gets a collection of action requests that are cross sent, sent by requestee, and recieved by the sender.
        /// This is only done when other methods fail such as to move an existing email address to a site acct user id.
        /// </summary>
        /// <param name="requestType">The type of requests to return.</param>
        /// <returns>A colleciton of action requests.</returns>
        public Collection<T> GetCrossSentActionRequests(ActionRequestType requestType)
        {
            Collection<T> requests = new Collection<T>();
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return requests;

            try
            {

                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_GetCrossSentActionRequests;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // Filters only by request type, with no paging and no total count.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", (int)requestType, DbType.Int32, 4));
                        con.Open();
                        using (DbDataReader reader = cmd.ExecuteReader())
                        {
                            while (reader.Read())
                            {
                                // Each cross-sent row is mapped the same way as any other request
                                // row.
                                T request = GetActionRequestFromReader(reader);
                                requests.Add(request);
                            }
                        }
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorRetrieving, ex));
            }
            return requests;
        }

        /// <summary>
        /// Gets a list of current group members from the group_Id and user_id values specified.
        /// </summary>
        /// <param name="userIdList">Comma separated list of user ids.</param>
        /// <param name="groupId"></param>
        /// <returns></returns>
        public List<long> GetExistingGroupMembers(string userIdList, long groupId)
        {
            // Returned empty when unlicensed or when the input has no numeric ids.
            List<long> results = new List<long>();
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return results;

            // Rebuilds the id list from the tokens that parse as long integers, because the list
            // is placed directly into the SQL text. For example, " 5, x,7 " becomes "5,7".
            StringBuilder safeUserIds = new StringBuilder();
            // A null list is treated as empty, so it produces no ids.
            foreach (string part in (userIdList ?? string.Empty).Split(','))
            {
                long id;
                if (long.TryParse(part.Trim(), out id))
                {
                    if (safeUserIds.Length > 0)
                    {
                        safeUserIds.Append(",");
                    }
                    safeUserIds.Append(id);
                }
            }

            // No query runs when no token was a valid number.
            if (safeUserIds.Length == 0)
            {
                return results;
            }

            // Finds which of the given users belong to the user group linked to the community
            // group by id and by matching name. The ids are inlined, and the group id goes through
            // the @communityGroupId parameter. The subquery is compared with =, so it must return
            // at most one row.
            string sql = string.Format(@"select user_id
                            from user_to_group_tbl 
                            where User_id in ({0})
                            and usergroup_id = (
                                select usergroup_id 
                                from usergroups 
                                join community_group_tbl
		                            on community_group_tbl.group_id = usergroups.community_group_id
		                            and community_group_tbl.group_name = usergroups.usergroup_name
                                where community_group_id = @communityGroupId and membership_group = 2
	                        )",
                  safeUserIds.ToString());


            // This method has no catch, so a database error reaches the caller as an unwrapped
            // SqlException.
            using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
            {
                using (SqlCommand cmd = con.CreateCommand())
                {
                    cmd.CommandText = sql;
                    cmd.CommandType = CommandType.Text;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("communityGroupId", groupId, DbType.Int64, 8));

                    con.Open();
                    using (DbDataReader reader = cmd.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Each returned user id is read as a 64-bit integer. Ids in the input
                            // that are not members are simply absent.
                            results.Add(reader.GetInt64(0));
                        }
                    }
                }
            }
            return results;
        }

        /// <summary>
        /// Deletes Action Requests.
        /// </summary>
        public void DeleteActionRequest(long actionRequestId)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;
            try
            {
                
                // Runs on its own connection and commits on its own. The overload below is the one
                // used inside a transaction.
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_DeleteActionRequest;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("InvitationId", actionRequestId, DbType.Int64, 8, ParameterDirection.Input));

                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorDeleting, ex));
            }
        }

        /// <summary>
        /// Deletes Action Requests.
        /// </summary>
        public void DeleteActionRequest(long actionRequestId, DbTransaction transaction)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;
            try
            {
                // Transaction overload used by AcceptFriendInvitation. When unlicensed it returns
                // before touching the caller's transaction.
                using (Command = GetInitializedDBCommand(transaction.Connection))
                {
                    Command.Transaction = transaction;

                    Command.CommandText = Proc_DeleteActionRequest;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(SqlDbParameter.SqlCreateParameter("InvitationId", actionRequestId, DbType.Int64, 8, ParameterDirection.Input));
                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                // This overload reports failures with the canceling-invitation message, not the
                // deleting message used by the other overload.
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorCancelingInvitation, ex));
            }
        }

        /// <summary>
        /// Deletes all Action Requests for a user.
        /// </summary>
        public void DeleteActionRequestsForUser(int userId)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;
            try
            {

                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        cmd.CommandText = Proc_DeleteUserActionRequests;
                        cmd.CommandType = CommandType.StoredProcedure;
                        // The int user id is sent as a 64-bit parameter.
                        cmd.Parameters.Add(SqlDbParameter.SqlCreateParameter("userId", userId, DbType.Int64, 8, ParameterDirection.Input));

                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorDeleting, ex));
            }
        }

        /// <summary>
        /// Deletes all Action Requests for an object.
        /// </summary>
        public void DeleteActionRequestsForObject(long objectId, ActionRequestType requestType)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;
            try
            {

                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        // Deletes by object id and request type only, with no user filter.
                        cmd.CommandText = Proc_DeleteActionRequestsForObject;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", objectId, DbType.Int64, 8));
                        // The enum value itself is passed, declared as a 32-bit integer.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", requestType, DbType.Int32, 4));


                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorDeleting, ex));
            }
        }


        /// <summary>
        /// Deletes Action Requests.
        /// </summary>
        public void DeleteActionRequests(long objectId, ActionRequestType requestType, long requesteeUserId)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;
            try
            {
                using (SqlConnection con = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = con.CreateCommand())
                    {
                        // Uses the same procedure as DeleteActionRequestsForObject but adds
                        // requesteeUserId, which narrows the delete to one requestee.
                        cmd.CommandText = Proc_DeleteActionRequestsForObject;
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", objectId, DbType.Int64, 8));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", requestType, DbType.Int32, 4));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserId", requesteeUserId, DbType.Int64, 8));
                        con.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorDeleting, ex));
            }
        }

        /// <summary>
        /// Deletes Action Requests.
        /// </summary>
        public void DeleteActionRequests(long objectId, ActionRequestType requestType, long requesteeUserId, DbTransaction transaction)
        {
            // Verify the license
            if (!LicenseManager.IsFeatureEnable(m_objRI, Feature.Communities))
                return;

            try
            {
                // Transaction overload used by AcceptGroupInvitation. When unlicensed it returns
                // without running, and the group add still runs in the caller's transaction.
                using (Command = GetInitializedDBCommand(transaction.Connection))
                {
                    Command.Transaction = transaction;
                    Command.CommandText = Proc_DeleteActionRequestsForObject;
                    Command.CommandType = CommandType.StoredProcedure;
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("objectId", objectId, DbType.Int64, 8));
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("requestType", requestType, DbType.Int32, 4));
                    Command.Parameters.Add(SqlDbParameter.SqlInParameter("requesteeUserId", requesteeUserId, DbType.Int64, 8));

                    Command.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.ThrowException(new ApplicationException(Cms.Community.Errors.Invitation_ErrorDeleting, ex));
            }
        }


        /// <summary>
        /// Retrieves all the fields from an invitation provider.
        /// </summary>
        /// <param name="reader">The DB read.</param>
        /// <returns></returns>
        private T GetActionRequestFromReader(DbDataReader reader)
        {
            // The row's RequestType picks the concrete subtype through the factory, with -1 when
            // the column is null. If the result is not a T, the cast gives null and the method
            // returns null.
            T request = ActionRequest.GetNewActionRequest((ActionRequestType)EkFunctions.ReadDbWholeNumber(reader["RequestType"], -1)) as T;
            if (request != null)
            {
                // Attaches the current request information so the built request carries this
                // call's context.
                request.RequestInformation = m_objRI;
                request.Id = EkFunctions.ReadDbLongNumber(reader["Id"], -1);
                request.LanguageId = EkFunctions.ReadDbWholeNumber(reader["LanguageId"], 0);
                request.SenderId = EkFunctions.ReadDbLongNumber(reader["RequesterUserId"], -1);
                request.ObjectId = EkFunctions.ReadDbLongNumber(reader["ObjectId"], -1);
                // The sender's name, email, display name and avatar come from the columns the
                // procedures join in.
                request.SetSender(EkFunctions.ReadDbString(reader["Sender_UserName"]), EkFunctions.ReadDbString(reader["Sender_EmailAddress"]), EkFunctions.ReadDbString(reader["Sender_First_Name"]), EkFunctions.ReadDbString(reader["Sender_Last_Name"]), EkFunctions.ReadDbString(reader["Sender_Display_Name"]), EkFunctions.ReadDbString(reader["Sender_Avatar"]));
                request.SetRequestDateValue(EkFunctions.ReadDbDate(reader["RequestDate"]));
                // The recipient email is read with ToString, so a null column gives an empty
                // string.
                request.Recipient = new ActionRecipient(reader["EmailAddress"].ToString());
                request.Recipient.UserId = EkFunctions.ReadDbLongNumber(reader["RequesteeUserId"], -1);
                request.Recipient.UserName = EkFunctions.ReadDbString(reader["User_Name"], false, false);
                request.Recipient.FirstName = EkFunctions.ReadDbString(reader["First_Name"], false, false);
                request.Recipient.LastName = EkFunctions.ReadDbString(reader["Last_Name"], false, false);
                request.Recipient.DisplayName = EkFunctions.ReadDbString(reader["Display_Name"], false, false);
                // Same display-name fallback as LookupRecipientMatches: blank becomes "First
                // Last".
                if (request.Recipient.DisplayName.Trim() == "")
                {
                    request.Recipient.DisplayName = request.Recipient.FirstName + " " + request.Recipient.LastName;
                }
                request.Recipient.Avatar = EkFunctions.ReadDbString(reader["avatar"], false, false);
                // A null RequesteeUserId reads as -1 and leaves the recipient unmarked. Any other
                // id, including 0, marks it as a valid user.
                if (request.Recipient.UserId != -1)
                {
                    request.Recipient.SetIsValidUser(true);
                }
            }
            return request;
        }

        /// <summary>
        /// Build two strings, emails and userIds, for communtiy invite.
        /// </summary>
        /// <param name="recipients"></param>
        /// <param name="emailList"></param>
        /// <param name="userIdList"></param>
        /// <param name="wrapEmailinQuotes"></param>
        private void LoadEmailAndUserIdlist(ActionRecipientCollection recipients, ref string emailList, ref string userIdList, bool wrapEmailinQuotes)
        {
            // Builds the two comma-separated lists that SaveInvitations and LookupRecipientMatches
            // pass on.
            StringBuilder emails = new StringBuilder();
            StringBuilder userIds = new StringBuilder();
            // Get the user lists
            foreach (ActionRecipient recipient in recipients)
            {

                // A UserId of -1 sends the recipient to the email list. Any other id, including 0,
                // goes to the id list, and that recipient's email is then not used.
                if (recipient.UserId == -1)
                {
                    // A recipient with no user id and no email adds nothing to either list.
                    if (!string.IsNullOrEmpty(recipient.Email))
                    {
                        if (emails.Length > 0)
                        {
                            emails.Append(",");
                        }
                        // With quoting on, each email gets its single quotes doubled and is
                        // wrapped in quotes plus a trailing space. For example, a@x and b'c@y give
                        // "'a@x' ,'b''c@y' ". With quoting off they give "a@x,b'c@y".
                        if (wrapEmailinQuotes)
                        {
                            emails.Append("'");
                            emails.Append(recipient.Email.Replace("'", "''"));
                        }
                        else
                        {
                            emails.Append(recipient.Email);
                        }
                        if (wrapEmailinQuotes)
                        {
                            emails.Append("' ");
                        }
                    }
                }
                else
                {
                    if (userIds.Length > 0)
                    {
                        userIds.Append(",");
                    }
                    userIds.Append(recipient.UserId);
                }
            }
            // Results are returned through the ref parameters. Either list is empty when no
            // recipient of that kind exists.
            emailList = emails.ToString();
            userIdList = userIds.ToString();
        }

        /// <summary>
        /// Loads the strategies registered under "CommunityGroup" on first access and reuses them
        /// for the life of this instance.
        /// </summary>
        protected List<CommunityGroupStrategy> CommunityGroupStrategyList
        {
            get
            {
                if (_communityGroupStrategyList == null)
                {
                    _communityGroupStrategyList = ObjectFactory.GetStrategyList<CommunityGroupStrategy>("CommunityGroup");
                }

                return _communityGroupStrategyList;
            }
        }
        /// <summary>
        /// Raises all the community group after-add events.
        /// </summary>
        /// <param name="communityGroupId"></param>
        /// <param name="userId"></param>
        protected void OnAfterAddUserToCommunityGroup(long communityGroupId, long userId)
        {
            // Each strategy's OnAfterUserAdd is called in list order with fresh event args. An
            // exception from one stops the rest and reaches the caller after the group change has
            // already committed.
            foreach (CommunityGroupStrategy strategy in CommunityGroupStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(communityGroupId, RequestInformation);
                
                strategy.OnAfterUserAdd(communityGroupId, userId, new CmsEventArgs(communityGroupId, RequestInformation));
            }

        }

        #endregion Methods
    }
}

#pragma warning restore 1591
