/*
 * Reads and writes CMS messages in SQL Server through stored procedures, plus a list query that a
 * criteria object builds. Each method opens its own connection from
 * RequestInformation.ConnectionString, and the using blocks dispose it. Add sends the id as an
 * in/out parameter and writes the id returned by the database back onto the message. Update and
 * Delete identify a row by its id. GetList lets the criteria fill the command against
 * cms_MessageView using GetColumnMap, maps each row to CmsMessageData with a nested message type,
 * and then reads a second result set for the total record count. Failures are logged with
 * EkException.LogException and rethrown.
 */
#region Namespaces
#region Using Directives

using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
#endregion Using Directives

#endregion Namespaces

namespace Jallavik.Cms.Messaging.DataIO
{
    #region CmsMessageDal  : Jallavik.Cms.DataIO.BaseBusinessDal

    /// <summary>
    /// Provides data access for messages
    /// </summary>
    internal class CmsMessageDal : BaseBusinessDal
    {
        #region Procedures

        /// <summary>
        /// These are the stored procedure names for add, update and delete. Listing is not done
        /// through a procedure; GetList builds its query from criteria instead.
        /// </summary>
        private const string Proc_AddMessage = "cms_AddCmsMessage";
        private const string Proc_UpdateMessage = "cms_UpdateCmsMessage";
        private const string Proc_DeleteMessage = "cms_DeleteCmsMessage";

        #endregion Procedures

        #region Constructors

        /// <summary>
        /// Constructs an instance of the CmsMessage Data Access Layer
        /// </summary>
        /// <param name="requestInformation"></param>
        public CmsMessageDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        { }

        #endregion Constructors

        #region Public Methods

        #region Add

        /// <summary>
        /// Adds a message
        /// </summary>
        /// <param name="message"></param>
        public void Add(CmsMessageData message)
        {
            // Every failure is logged and then rethrown with a bare throw, which keeps the
            // original stack trace for the caller.
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    comm.CommandText = Proc_AddMessage;
                    comm.CommandType = CommandType.StoredProcedure;
                    // MessageId is in/out, so the value the procedure writes is read back after
                    // execution and stored in message.Id.
                    comm.Parameters.Add(SqlDbParameter.SqlInOutParameter("MessageId", message.Id, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageTitle", message.Title, DbType.String, 100));
                    // Both body sizes are taken from the string lengths, so TextBody and HtmlBody
                    // must be non-null or a NullReferenceException is raised before the connection
                    // opens. MessageType must also be non-null, because its Id is read a few lines
                    // below.
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageTextBody", message.TextBody, DbType.String, message.TextBody.Length));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageHtmlBody", message.HtmlBody, DbType.String, message.HtmlBody.Length));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageSubject", message.Subject, DbType.String, 300));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", message.LanguageId, DbType.Int32, 4));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageType", message.MessageType.Id, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("isDefault", message.IsDefaultMessage, DbType.Boolean, 2));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("siteId", message.SiteId, DbType.Int64, 8));
                    // Add is the only call that sends addAllLanguages, and it takes the value from
                    // the request's multilingual setting, not from the message.
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("addAllLanguages", RequestInformation.EnableMultilingual, DbType.Boolean, 2));

                    conn.Open();
                    comm.ExecuteNonQuery();

                    // The unboxing cast to long only works if the procedure returns a bigint in
                    // MessageId. A DBNull value would throw InvalidCastException, which the catch
                    // logs and rethrows.
                    message.Id = (long)comm.Parameters["MessageId"].Value;
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion Add

        #region Update

        /// <summary>
        /// Update a message
        /// </summary>
        /// <param name="message">Message to update, find using id member of the object</param>
        public void Update(CmsMessageData message)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    comm.CommandText = Proc_UpdateMessage;
                    comm.CommandType = CommandType.StoredProcedure;
                    // Unlike Add, the id here is input only and selects the row to change, and the
                    // message is not modified afterwards.
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("MessageId", message.Id, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageTitle", message.Title, DbType.String, 100));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageTextBody", message.TextBody, DbType.String, message.TextBody.Length));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageHtmlBody", message.HtmlBody, DbType.String, message.HtmlBody.Length));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageSubject", message.Subject, DbType.String, 300));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("languageId", message.LanguageId, DbType.Int32, 4));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageType", message.MessageType.Id, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("siteId", message.SiteId, DbType.Int64, 8));
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("isDefault", message.IsDefaultMessage, DbType.Boolean, 2));

                    conn.Open();
                    comm.ExecuteNonQuery();
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion Update

        #region Delete

        /// <summary>
        /// Deletes a message
        /// </summary>
        /// <param name="id">Id of the message to delete</param>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    comm.CommandText = Proc_DeleteMessage;
                    comm.CommandType = CommandType.StoredProcedure;
                    // Only SqlException is caught and logged. Any other exception passes to the
                    // caller without being logged.
                    comm.Parameters.Add(SqlDbParameter.SqlInParameter("messageId", id, DbType.Int64, 8));

                    conn.Open();
                    comm.ExecuteNonQuery();
                }
            }
            catch (SqlException ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion Delete

        #region GetList

        /// <summary>
        /// Retrieves list of messages that meet the assigned criteria
        /// </summary>
        /// <param name="criteria">Criteria by which to filter messages</param>
        /// <returns>List of <see cref="CmsMessageData"/></returns>
        public List<CmsMessageData> GetList(Common.Criteria<CmsMessageProperty> criteria)
        {
            // If no rows match, an empty list is returned rather than null.
            List<CmsMessageData> emailMessages = new List<CmsMessageData>();

            // The property-to-column map is what lets the criteria turn CmsMessageProperty filters
            // and sorts into cms_MessageView column names.
            Dictionary<CmsMessageProperty, string> ColumnMap = GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand comm = conn.CreateCommand())
                {
                    // Obtains pagination
                    criteria.PopulateCommand(comm, ColumnMap, "cms_MessageView");

                    // The connection opens only after the criteria has filled in the command.
                    // CloseConnection closes it when the reader is disposed.
                    conn.Open();
                    // the command returns two result sets: the messages, then the total record count
                    using (DbDataReader reader = comm.ExecuteReader(CommandBehavior.CloseConnection))
                    {
                        while (reader.Read())
                        {
                            emailMessages.Add(GetEmailMessageFromReader(reader));
                        }

                        // The return values of NextResult and Read are not checked, so the command
                        // must always produce a second result set with at least one row holding an
                        // int in column 0.
                        reader.NextResult();
                        reader.Read();
                        // number 0 is the SQL generated parameter for returning count of available records
                        criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                    }
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }

            // The list is returned only on success. After a failure the exception propagates and
            // criteria.PagingInfo.TotalRecords may not have been set.
            return emailMessages;
        }

        /// <summary>
        /// The get email message from reader.
        /// </summary>
        /// <param name="reader">
        /// The reader.
        /// </param>
        /// <returns>
        /// The <see cref="CmsMessageData"/>.
        /// </returns>
        private CmsMessageData GetEmailMessageFromReader(DbDataReader reader)
        {
            // Reads the current row by the view's column names. The message type is built from
            // that same row, so cms_MessageView must also expose message_type, MessageTypeScope
            // and MessageTypeName.
            CmsMessageData data = new CmsMessageData();
            data.Id = EkFunctions.ReadDbLong(reader["emailmessages_id"]);
            data.Title = EkFunctions.ReadDbString(reader["message_title"]);
            data.TextBody = EkFunctions.ReadDbString(reader["text_body"]);
            data.HtmlBody = EkFunctions.ReadDbString(reader["html_body"]);
            data.Subject = EkFunctions.ReadDbString(reader["message_subject"]);
            data.LanguageId = EkFunctions.ReadDbWholeNumber(reader["message_language"]);
            data.IsDefaultMessage = EkFunctions.ReadDbBool(reader["isDefault"]);
            data.SiteId = EkFunctions.ReadDbLong(reader["site_id"]);
            data.MessageType = GetMessageTypeFromReader(reader);

            return data;
        }

        /// <summary>
        /// Reads the message type from the columns joined into the message view. These names differ
        /// from the MessageTypeId, Scope and Name columns that CmsMessageTypeDal reads from its own
        /// table.
        /// </summary>
        internal CmsMessageTypeData GetMessageTypeFromReader(DbDataReader reader)
        {
            return new CmsMessageTypeData
            {
                Id = EkFunctions.ReadDbLong(reader["message_type"]),
                Scope = EkFunctions.ReadDbString(reader["MessageTypeScope"]),
                Name = EkFunctions.ReadDbString(reader["MessageTypeName"])
            };
        }

        /// <summary>
        /// Maps criteria <see cref="CmsMessageProperty"/> to native SQL columns
        /// </summary>
        /// <returns></returns>
        private Dictionary<CmsMessageProperty, string> GetColumnMap()
        {
            // The keys are the properties a criteria filter can use. Each value must be a column
            // of cms_MessageView, because the criteria uses it to build the query.
            return new Dictionary<CmsMessageProperty, string>
                {
                    { CmsMessageProperty.Id, "emailmessages_id" },
                    { CmsMessageProperty.Title, "message_title" },
                    { CmsMessageProperty.Subject, "message_subject" },
                    { CmsMessageProperty.TextBody, "text_Body" },
                    { CmsMessageProperty.HtmlBody, "html_Body" },
                    { CmsMessageProperty.LanguageId, "message_language" },
                    { CmsMessageProperty.MessageType, "message_type" },
                    { CmsMessageProperty.IsDefaultMessage, "isDefault"},
                    { CmsMessageProperty.SiteId, "site_id" },
                    // These are joined on table columns for ease of query creation at this level
                    { CmsMessageProperty.MessageTypeScope, "MessageTypeScope" },
                    { CmsMessageProperty.MessageTypeName, "MessageTypeName" }
                };
        }

        #endregion Get List
        #endregion Public Methods
    }
    #endregion CmsMessageDal
}
