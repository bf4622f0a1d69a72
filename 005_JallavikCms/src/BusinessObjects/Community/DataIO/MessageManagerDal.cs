/*
 * Reads private messages for the current request from PrivateMessageListView and joins each
 * message with its recipients. GetList has the criteria object write the query into a command,
 * using GetColumnMap to turn message properties into view column names. It then walks the rows
 * with the two marshalers. Each row carries one message and one recipient, so rows that share a
 * message id are folded into a single PrivateMessageData. A second result set supplies the total
 * row count for paging.
 */
using System.Collections.Generic;
using System.Data.Common;
using System.Data.SqlClient;

using Jallavik.Cms;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;

namespace Jallavik.Cms.BusinessObjects.Community.DataIO
{
    /// <summary>
    /// Message data access built on BaseBusinessDal, whose RequestInformation supplies the
    /// connection string and the caller and user ids used for filtering.
    /// </summary>
    class MessageManagerDal : BaseBusinessDal
    {
        #region Constructor
        /// <summary>
        /// Blocks construction without request information, so the public constructor is the only
        /// way to create an instance.
        /// </summary>
        private MessageManagerDal() : base(null) { }
        public MessageManagerDal(EkRequestInformation requestInformation) : base(requestInformation) { }
        #endregion

        #region Public
        public List<PrivateMessageData> GetList(PrivateMessageCriteria criteria)
        {
            List<PrivateMessageData> list = new List<PrivateMessageData>();
            // Built fresh on each call; PopulateCommand uses it to translate the criteria's
            // properties into view column names.
            Dictionary<PrivateMessageProperty, string> columnMap = GetColumnMap();

            try
            {
                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        criteria.PopulateCommand(cmd, columnMap, "PrivateMessageListView");
                        conn.Open();
                        // CloseConnection ties the connection's lifetime to the reader, so
                        // disposing the reader also closes the connection.
                        using (DbDataReader dr = cmd.ExecuteReader(System.Data.CommandBehavior.CloseConnection))
                        {
                            while (dr.Read())
                            {
                                PrivateMessageData message = GetPrivateMessageFromReader(dr);
                                PrivateMessageRecipientData recipient = GetPrivateMessageRecipientFromReader(dr);

                                // Rows for one message are matched by id with a linear search over
                                // the list built so far. For example, a message sent to three
                                // users arrives as three rows and ends as one item with three
                                // recipients.
                                PrivateMessageData existingMessage = list.Find(m => m.Id == message.Id);

                                if (existingMessage == null)
                                {
                                    message.AddRecipient(recipient);
                                    // A message is kept only if the caller id or the user id
                                    // matches the sender or this row's recipient. The check runs
                                    // only when the id is not yet in the list, so a rejected
                                    // message can still be added by a later row with the same id,
                                    // and then holds recipients from that row onward.
                                    if (this.RequestInformation.CallerId == message.FromUserID || this.RequestInformation.CallerId == recipient.ToUserID || this.RequestInformation.UserId == message.FromUserID || this.RequestInformation.UserId == recipient.ToUserID)
                                    {
                                        list.Add(message);
                                    }
                                }
                                else
                                {
                                    existingMessage.AddRecipient(recipient);
                                }
                            }

                            // The command must return a second result set with at least one row.
                            // Its first column is the total count, which is stored in the
                            // criteria's paging info, so PagingInfo must be set.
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
        #endregion

        #region Private
        #region Marshaler
        private PrivateMessageData GetPrivateMessageFromReader(DbDataReader reader)
        {
            PrivateMessageData message = new PrivateMessageData();
            message.Id = EkFunctions.ReadDbLongNumber(reader["private_message_id"], 0);
            // The folder is not read from the row; every message gets 0.
            message.FolderID = 0;
            message.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]);
            message.Ext_Values = EkFunctions.ReadDbWholeNumber(reader["ext_val"]);
            message.Subject = EkFunctions.ReadDbString(reader["subject_line"]);
            message.Message = EkFunctions.ReadDbString(reader["message_text"]);

            message.FromUserID = EkFunctions.ReadDbLongNumber(reader["from_user_id"], 0);
            message.FromUserDisplayName = EkFunctions.ReadDbString(reader["from_display_name"]);
            // Only a stored value of 1 counts as deleted.
            message.FromUserDeleted = EkFunctions.ReadDbWholeNumber(reader["from_user_deleted"]) == 1;

            return message;
        }

        private PrivateMessageRecipientData GetPrivateMessageRecipientFromReader(DbDataReader reader)
        {
            PrivateMessageRecipientData recipient = new PrivateMessageRecipientData();

            recipient.Id = EkFunctions.ReadDbLongNumber(reader["user_to_p_msg_id"], 0);
            recipient.ToUserDisplayName = EkFunctions.ReadDbString(reader["to_display_name"]);
            recipient.ToUserID = EkFunctions.ReadDbLongNumber(reader["to_user_id"], 0);
            // Read from the same column as the message id, which links the recipient back to its
            // message.
            recipient.PrivateMessageID = EkFunctions.ReadDbLongNumber(reader["private_message_id"], 0);
            recipient.Read = EkFunctions.ReadDbBool(reader["is_read"]);

            return recipient;
        }

        /// <summary>
        /// Keys are message properties and values are column names in the list view; adding a
        /// duplicate key would make Add throw.
        /// </summary>
        private Dictionary<PrivateMessageProperty, string> GetColumnMap()
        {
            Dictionary<PrivateMessageProperty, string> map = new Dictionary<PrivateMessageProperty, string>();

            map.Add(PrivateMessageProperty.Id, "private_message_id");
            map.Add(PrivateMessageProperty.Subject, "subject_line");
            map.Add(PrivateMessageProperty.DateCreated, "date_created");
            map.Add(PrivateMessageProperty.FolderID, "folder_id");
            map.Add(PrivateMessageProperty.ToUserID, "to_user_id");
            map.Add(PrivateMessageProperty.FromUserID, "from_user_id");
            map.Add(PrivateMessageProperty.ReadStatus, "is_read");

            map.Add(PrivateMessageProperty.FromUserDisplayName, "from_display_name");
            map.Add(PrivateMessageProperty.FromUserDeleted, "from_user_deleted");

            map.Add(PrivateMessageProperty.ToUserDisplayName, "to_display_name");

            map.Add(PrivateMessageProperty.RecipientId, "user_to_p_msg_id");
            map.Add(PrivateMessageProperty.Ext_Values, "ext_val");
            map.Add(PrivateMessageProperty.Message, "message_text");
            map.Add(PrivateMessageProperty.RecipientExt_Values, "to_ext_val");

            return map;
        }

        #endregion
        #endregion
    }
}
