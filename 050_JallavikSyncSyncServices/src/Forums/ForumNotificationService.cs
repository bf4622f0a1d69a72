/*
 * Emails the watchers of a forum thread when a new topic or a reply is posted. DoWork reads the
 * post and its forum details through cms_dboard_getmessage and picks a stored template through
 * GetDefaultMessage. It then lists the watchers with cms_dboard_watch_posts and calls
 * SendNotifyMessage for each one. SendNotifyMessage either fills the template's @app...@
 * placeholders through ReplaceEmailValues or builds a fixed HTML body, then sends it over the SMTP
 * settings carried on the action key. The action row is marked as a success after all watchers are
 * processed, or as a failure with the exception message.
 */
using Jallavik.ASM.AssetConfig;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Microsoft.Practices.Unity;
using System;
using System.Data;
using System.Data.Common;
using System.Net.Mail;
using System.Text;
using System.Web;

namespace Jallavik.Sync.SyncServices.Forums
{
    public class ForumNotificationService : ActionService
    {
        public ForumNotificationService(IUnityContainer container) : base(container)
        {
            //DE017276 :start
            _ewsContainer = container;
            //DE017276 :end
        }

        #region Overridden Methods

        /// <summary>
        /// The post row is read first because its system email, board id and forum fields feed
        /// every later email. If no row comes back, Invalid Post is thrown, recorded through
        /// MarkAsFailure and rethrown to the caller.
        /// </summary>
        public override void DoWork(ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
            DateTime todaysDate = DateTime.UtcNow;
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database database = factory.Create(confData.Database);
            DbCommand cmd = database.GetStoredProcCommand("cms_dboard_getmessage");
            database.AddInParameter(cmd, "messageid", DbType.Int64, actionKey.ContentID);
            database.AddInParameter(cmd, "lang", DbType.Int32, actionKey.ContentLanguage);

            NotifyMessageData msgData = null;
            NotifyForumData forumData = null;
            IDataReader reader = null;
            string systempEmail = "";
            long boardid = 0;
            try
            {
                reader = database.ExecuteReader(cmd);

                if (reader.Read())
                {
                    forumData = new NotifyForumData();
                    // Columns 10 and 11 come after the forum fields, which FillInForumFields reads
                    // from index 0 onward. The procedure's column order must therefore match these
                    // indexes and the offsets in FillInForumFields.
                    systempEmail = reader.GetString(10);
                    boardid = reader.GetInt64(11);
                    FillInForumFields(ref forumData, reader, 0);
                    // The host part of every link comes from the site URL in the service config,
                    // not from the database row.
                    forumData.URL = confData.SiteURL;
                }
                else
                {
                    throw new Exception("Invalid Post");
                }

                if (reader != null)
                {
                    // The first reader is closed and set to null before the variable is reused for
                    // the watcher query. As a result, the finally block only has to close
                    // whichever reader is open last.
                    reader.Close();
                    reader = null;
                }



                // ContentType 1 selects the new-topic template, which is message type 9. Any other
                // value selects the reply template, type 10.
                if (actionKey.ContentType == 1)
                {
                    msgData = GetDefaultNewTopicMessage(confData, actionKey);
                }
                else
                {
                    msgData = GetDefaultReplyMessage(confData, actionKey);
                }

                // Watchers are mailed only when the forum id is positive and a system sender
                // address exists. Otherwise the action fails with one of the two reasons below.
                if (forumData.ID > 0 && systempEmail != "")
                {
                    cmd = database.GetStoredProcCommand("cms_dboard_watch_posts");
                    database.AddInParameter(cmd, "messageid", DbType.Int64, actionKey.ContentID);
                    // The action key's FolderId is passed as the userid parameter of the watcher
                    // query.
                    database.AddInParameter(cmd, "userid", DbType.Int64, actionKey.FolderId);
                    reader = database.ExecuteReader(cmd);
                    while (reader.Read())
                    {
                        NotifyUserData userData = new NotifyUserData();
                        FillInUserFields(ref userData, reader, 0);
                        // SendNotifyMessage catches its own errors. A watcher whose email cannot
                        // be built or sent therefore neither stops this loop nor prevents
                        // MarkAsSuccess.
                        SendNotifyMessage(userData, forumData, msgData, actionKey, systempEmail, boardid);
                    }
                }
                else
                {
                    // Invalid Forum is reported before the missing-email message, so an ID of 0
                    // with an empty system email yields Invalid Forum.
                    if (forumData.ID == 0)
                    {
                        throw new Exception("Invalid Forum");
                    }

                    throw new Exception("System Email is not set");
                }
                
                // Success is recorded only after every watcher row has been read.
                MarkAsSuccess(confData.Database, actionKey.ActionID);
            }
            catch (Exception ex)
            {
                // Every exception, including the ones thrown above, is recorded against the action
                // id and then rethrown.
                MarkAsFailure(confData.Database, actionKey.ActionID, ex.Message);
                throw;
            }
            finally
            {
                forumData = null;
                if (reader != null)
                {
                    reader.Close();
                    reader = null;
                }
            }
        }

        #endregion

        #region Public Methods

        /// <summary>
        /// Uses stored message type 10, the template chosen by DoWork for any ContentType other
        /// than 1.
        /// </summary>
        public NotifyMessageData GetDefaultReplyMessage(ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
            return GetDefaultMessage(10, confData, actionKey);
        }
        /// <summary>
        /// Uses stored message type 9, the template chosen by DoWork when ContentType is 1.
        /// </summary>
        public NotifyMessageData GetDefaultNewTopicMessage(ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
            return GetDefaultMessage(9, confData, actionKey);
        }

        /// <summary>
        /// Looks up the stored email template for the given type and language through
        /// cms_msg_getdefault. It never returns null: both a missing row and an error while reading
        /// produce a new NotifyMessageData. SendNotifyMessage then checks that object's ID to
        /// decide between the template and its built-in text.
        /// </summary>
        private NotifyMessageData GetDefaultMessage(int msgType, ServiceSpecificConfigData confData, ContentActionKey actionKey)
        {
            DatabaseProviderFactory factory = new DatabaseProviderFactory();
            Database database = factory.Create(confData.Database);
            DbCommand cmd = database.GetStoredProcCommand("cms_msg_getdefault");
            database.AddInParameter(cmd, "typeid", DbType.Int32, msgType);
            database.AddInParameter(cmd, "lang", DbType.Int32, actionKey.ContentLanguage);

            NotifyMessageData msgData = null;
            IDataReader reader = null;
            try
            {
                reader = database.ExecuteReader(cmd);
                if (reader.Read())
                {
                    msgData = new NotifyMessageData();
                    FillInMessageFields(ref msgData, reader);
                }
            }
            catch
            {
                // Errors are not passed on. An empty message object is returned instead, so the
                // notification can still use the built-in text whenever the object's ID is not
                // positive.
                msgData = new NotifyMessageData();
            }
            finally
            {
                if (reader != null)
                {
                    reader.Close();
                    reader = null;
                }
            }
            // Covers the case where no row was read and msgData is still null.
            return msgData ?? new NotifyMessageData();
        }

        //@appTopicTitle@ - Subject of forum thread
        //@appTopicId@ - Content id of forum thread
        //@appRecipientDisplayName@ - Display name of the
        //notification user
        //@appRecipientId@ - Id of the notification user
        //@appRecipientFirstName@ - First name of the notification user
        //@appRecipientLastName@ - Last name of the notification user
        //@appRecipientEmail@ - Email of the notification user
        //@appHostUrl@ - Domain name of CMS instance
        //@appForumUrl@ - Path to Forum.aspx page
        //@appPostMessage@ - Text of post
        //@appPosterId@ - Id of the user that made the post. If user is anonymous it's
        //0
        //@appPosterDisplayName@ - Display name of the poster. If anonymous it's the
        //anonymous name
        //@appPosterProfileUrl@ - URL to the profile page of the user that made the
        //post
        //@appPosterIPAddress@ - IP Address of user that made the post
        //@appPostUrl@ - URL to the forum page with the topic and post
        //highlighted
        public string ReplaceEmailValues(string messagetext, NotifyUserData userData, NotifyForumData forumData, ContentActionKey actionKey, long boardid)
        {
            // Each placeholder is substituted with string.Replace, which swaps every occurrence in
            // the text, not just the first.
            messagetext = messagetext.Replace("@appTopicTitle@", forumData.TopicTitle);
            messagetext = messagetext.Replace("@appTopicId@", forumData.TopicID.ToString());
            messagetext = messagetext.Replace("@appRecipientDisplayName@", userData.DisplayName);
            messagetext = messagetext.Replace("@appRecipientId@", userData.ID.ToString());
            messagetext = messagetext.Replace("@appRecipientFirstName@", userData.FirstName);
            messagetext = messagetext.Replace("@appRecipientLastName@", userData.LastName);
            messagetext = messagetext.Replace("@appRecipientEmail@", userData.EmailAddress);
            messagetext = messagetext.Replace("@appHostUrl@", forumData.URL);
            // @appForumUrl@ has no scheme or host. It is the site path joined directly to the
            // forum page name.
            messagetext = messagetext.Replace("@appForumUrl@", actionKey.WebConfigSitePath + forumData.FileName);
            messagetext = messagetext.Replace("@appPostMessage@", forumData.MessageText);

            // A poster counts as identified only when the display name is not "anonymous" in any
            // letter case and the user id is positive. Otherwise the values become id 0, the name
            // Anonymous and a link to the bare forum page.
            if (forumData.CommentDisplayName.ToLower() != "anonymous" && forumData.UserID > 0)
            {
                messagetext = messagetext.Replace("@appPosterId@", forumData.UserID.ToString());
                messagetext = messagetext.Replace("@appPosterDisplayName@", forumData.CommentDisplayName);
                // A '?' already in FileName switches the joiner to '&'. With boardid 3 and UserID
                // 7, forum.aspx becomes forum.aspx?boardid=3&g=profile&u=7, while forum.aspx?x=1
                // becomes forum.aspx?x=1&boardid=3&g=profile&u=7.
                messagetext = messagetext.Replace("@appPosterProfileUrl@", "http://" + forumData.URL + actionKey.WebConfigSitePath + forumData.FileName + (forumData.FileName.IndexOf("?") > -1 ? "&" : "?") + "boardid=" + boardid.ToString() + "&g=profile&u=" + forumData.UserID.ToString());
            }
            else
            {
                messagetext = messagetext.Replace("@appPosterId@", 0.ToString());
                messagetext = messagetext.Replace("@appPosterDisplayName@", "Anonymous");
                messagetext = messagetext.Replace("@appPosterProfileUrl@", "http://" + forumData.URL + actionKey.WebConfigSitePath + forumData.FileName);
            }

            messagetext = messagetext.Replace("@appPosterIPAddress@", forumData.MessageIPAddress);
            // The post link uses g=posts with the topic id. For boardid 3 and TopicID 42 it ends
            // in boardid=3&g=posts&t=42.
            messagetext = messagetext.Replace("@appPostUrl@", "http://" + forumData.URL + actionKey.WebConfigSitePath + forumData.FileName + (forumData.FileName.IndexOf("?") > -1 ? "&" : "?") + "boardid=" + boardid.ToString() + "&g=posts&t=" + forumData.TopicID.ToString());
            return messagetext;
        }
        /*
        @appTopicTitle@ - Subject of the forum post
        @appTopicId@ - Content Id of the forum thread
        @appRecipientDisplayName@ - Display name of the notification user
        @appRecipientId@ - Id of the notification user
        @appRecipientFirstName@ - First name of the notification user
        @appRecipientLastName@ - Last name of the notification user
        @appRecipientEmail@ - Email of the notification user
        @appHostUrl@ - Domain name of CMS instance
        @appForumUrl@ - Path to Forum.aspx page
        @appPostMessage@ - Text of post
        @appPosterId@ - Id of the user that made the post. If user is anonymous 
            it's 0
        @appPosterDisplayName@ - Display name of the poster. If anonymous it's the
            anonymous name
        @appPosterProfileUrl@ - URL to the profile page of the user that made the
            post
        @appPosterIPAddress@ - IP Address of user that made the post
        @appPostUrl@ - URL to the forum page with the topic and post highlighted

         */
        public void SendNotifyMessage(NotifyUserData userData, NotifyForumData forumData, NotifyMessageData msgData, ContentActionKey actionKey, string systememail, long boardid)
        {
            // Builds and sends one email to one watcher. With a stored template (ID > 0), the
            // subject and body are the template fields after placeholder replacement. Otherwise a
            // fixed HTML body is built, worded for a new thread when ContentType is 1 and for a
            // reply otherwise. Every exception, from creating the addresses to SMTP delivery, is
            // caught and dropped, so the caller gets no signal that a single send failed.
            try
            {
                // The sender is the system email read from the post row in DoWork, and the
                // recipient is the watcher's own address.
                string email = systememail;
                string toAddr = userData.EmailAddress;
                string subject = "";
                StringBuilder body = new StringBuilder();
                if (actionKey.ContentType == 1)
                {
                    if (msgData.ID > 0)
                    {
                        subject = ReplaceEmailValues(msgData.Subject, userData, forumData, actionKey, boardid);

                        body.Append(ReplaceEmailValues(msgData.Text, userData, forumData, actionKey, boardid));
                    }
                    else
                    {
                        // HtmlDecode is applied to the topic title only in the subject. The HTML
                        // body inserts TopicTitle as stored.
                        subject = "A new post has been added to " + HttpUtility.HtmlDecode(forumData.TopicTitle);

                        body.Append(userData.DisplayName).Append(",");

                        body.Append("<br />");
                        body.Append("<br />");

                        // This is the same identified-poster test as in ReplaceEmailValues. Only
                        // identified posters get a profile link around their name, and everyone
                        // else is shown by display name alone.
                        if (forumData.CommentDisplayName.ToLower() != "anonymous" && forumData.UserID > 0)
                        {
                            body.Append("<a href=\"http://").Append(forumData.URL).Append(actionKey.WebConfigSitePath).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("board=").Append(boardid).Append("&g=profile&u=").Append(forumData.UserID.ToString()).Append("\">").Append(forumData.CommentDisplayName).Append("</a> ").Append("has created a thread you have subscribed to").Append(".");
                        }
                        else
                        {
                            body.Append(forumData.CommentDisplayName).Append(" ").Append("has created a thread you have subscribed to").Append(".");
                        }
                        body.Append("<br />");
                        body.Append("<br />");

                        body.Append("This thread is located at").Append(":<br />");
                        body.Append(forumData.TopicTitle).Append("<br />");
                        // Both the anchor's href and its visible text carry the thread link, built
                        // with boardid and g=posts&t=TopicID.
                        body.Append("<a href=\"http://").Append(forumData.URL).Append(actionKey.WebConfigSitePath).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("boardid=").Append(boardid.ToString()).Append("&g=posts&t=").Append(forumData.TopicID.ToString()).Append("\">http://").Append(forumData.URL).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("boardid=").Append(boardid.ToString()).Append("&g=posts&t=").Append(forumData.TopicID.ToString()).Append("</a>");
                        body.Append("<br />");
                        body.Append("<br />");

                        body.Append("Here is the message that has been posted").Append(":");
                        body.Append("<br />");
                        body.Append("***************<br />");
                        body.Append(forumData.MessageText).Append("<br />");
                        body.Append("***************<br />");

                        body.Append("<br />");
                        body.Append("<br />");
                        body.Append("Forums Team").Append("<br/>");
                    }
                }
                else
                {
                    if (msgData.ID > 0)
                    {
                        subject = ReplaceEmailValues(msgData.Subject, userData, forumData, actionKey, boardid);

                        body.Append(ReplaceEmailValues(msgData.Text, userData, forumData, actionKey, boardid));
                    }
                    else
                    {
                        // Reply notifications use a "Reply to" subject and "has replied" wording,
                        // but otherwise follow the same layout as the new-thread body.
                        subject = "Reply to " + HttpUtility.HtmlDecode(forumData.TopicTitle);
                        //SET THE BODY MESSAGE
                        body.Append(userData.DisplayName).Append(",");

                        body.Append("<br />");
                        body.Append("<br />");

                        if (forumData.CommentDisplayName.ToLower() != "anonymous" && forumData.UserID > 0)
                        {
                            body.Append("<a href=\"http://").Append(forumData.URL).Append(actionKey.WebConfigSitePath).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("boardid=").Append(boardid.ToString()).Append("&g=profile&u=").Append(forumData.UserID.ToString()).Append("\">").Append(forumData.CommentDisplayName).Append("</a> ").Append("has replied to a thread you have subscribed to").Append(".");
                        }
                        else
                        {
                            body.Append(forumData.CommentDisplayName).Append(" ").Append("has replied to a thread you have subscribed to").Append(".");
                        }
                        body.Append("<br />");
                        body.Append("<br />");

                        body.Append("This thread is located at").Append(":<br />");
                        body.Append(forumData.TopicTitle).Append("<br />");
                        body.Append("<a href=\"http://").Append(forumData.URL).Append(actionKey.WebConfigSitePath).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("boardid=").Append(boardid.ToString()).Append("&g=posts&t=").Append(forumData.TopicID.ToString()).Append("\">http://").Append(forumData.URL).Append(actionKey.WebConfigSitePath).Append(forumData.FileName).Append(forumData.FileName.IndexOf("?") > -1 ? "&" : "?").Append("boardid=").Append(boardid.ToString()).Append("&g=posts&t=").Append(forumData.TopicID.ToString()).Append("</a>");
                        body.Append("<br />");
                        body.Append("<br />");

                        body.Append("Here is the message that has been posted").Append(":");
                        body.Append("<br />");
                        body.Append("***************<br />");
                        body.Append(forumData.MessageText).Append("<br />");
                        body.Append("***************<br />");

                        body.Append("<br />");
                        body.Append("<br />");
                        body.Append("Forums Team").Append("<br/>");
                    }
                }
                // IsBodyHtml is set so that the <br /> and anchor markup in the body render as
                // formatting.
                MailMessage message = new MailMessage();
                //To
                message.To.Add(new MailAddress(toAddr));
                //From
                message.From = new MailAddress(email);
                //Body
                message.Body = body.ToString();
                //Subject
                message.Subject = subject;
                //Is Html
                message.IsBodyHtml = true;

                // The SMTP server, port and credentials all come from the action key, which
                // ManageContentService fills from the site database settings. Credentials are
                // attached only when the user name is non-empty.
                System.Net.Mail.SmtpClient client = new System.Net.Mail.SmtpClient(actionKey.SMTPServer, actionKey.SMTPPort);
                if (actionKey.SMTPUsername.Length > 0)
                {
                    client.Credentials = new System.Net.NetworkCredential(actionKey.SMTPUsername, actionKey.SMTPPassword);
                }
                client.Send(message);
            }
            catch
            {
            }
        }

        #endregion

        #region Database Access

        /// <summary>
        /// Reads template columns 0 to 5 in order: id, title, text, subject, language and message
        /// type. The post-increment advances the index by one column per field.
        /// </summary>
        private void FillInMessageFields(ref NotifyMessageData msgData, IDataReader dataReader)
        {
            int startIndex = 0;
            msgData.ID = dataReader.GetInt64(startIndex++);
            msgData.Title = dataReader.GetString(startIndex++);
            msgData.Text = dataReader.GetString(startIndex++);
            msgData.Subject = dataReader.GetString(startIndex++);
            msgData.LanguageID = dataReader.GetInt32(startIndex++);
            msgData.MessageType = dataReader.GetInt32(startIndex++);
        }
        /// <summary>
        /// Maps the post row using fixed offsets from startIndex. Offset 3 is not read here, and
        /// DoWork reads offsets 10 and 11 separately.
        /// </summary>
        private void FillInForumFields(ref NotifyForumData forumData, IDataReader dataReader, int startIndex)
        {
            forumData.ID = dataReader.GetInt64(startIndex);
            forumData.UserID = dataReader.GetInt64(startIndex + 1);
            forumData.TopicID = dataReader.GetInt64(startIndex + 2);
            forumData.MessageText = dataReader.GetString(startIndex + 4);
            forumData.MessageDate = dataReader.GetDateTime(startIndex + 5);
            forumData.CommentDisplayName = dataReader.GetString(startIndex + 6);
            forumData.MessageIPAddress = dataReader.GetString(startIndex + 7);
            forumData.FileName = dataReader.GetString(startIndex + 8);
            forumData.TopicTitle = dataReader.GetString(startIndex + 9);
        }
        private void FillInUserFields(ref NotifyUserData userData, IDataReader dataReader, int startIndex)
        {
            userData.ID = dataReader.GetInt64(startIndex);
            userData.UserName = dataReader.GetString(startIndex + 1);
            userData.FirstName = dataReader.GetString(startIndex + 5);
            userData.LastName = dataReader.GetString(startIndex + 6);
            if (!dataReader.IsDBNull(startIndex + 3))
            {
                userData.DisplayName = dataReader.GetString(startIndex + 3);
            }
            else
            {
                userData.DisplayName = userData.FirstName;
            }
            userData.EmailAddress = dataReader.GetString(startIndex + 4);
        }

        #endregion

    }
}
