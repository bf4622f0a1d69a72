/*
 * Works out which replacement tokens a given email message type offers by combining several
 * template-data objects. GetTokens starts with SystemMessageData, adds template-data objects
 * chosen by a switch on the message type, and then joins each object's GetTokenList output in the
 * order they were added. A few types clear the list, either replacing it with only blog-comment
 * tokens or leaving it empty. Any type without a case falls through the switch and gets only the
 * system tokens. No de-duplication is done, so a token offered by two objects appears twice.
 */
#region Namespaces
#region Using Directives

using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Messaging.MessageFormatting;

#endregion Using Directives

#endregion Namespaces

namespace Jallavik.Cms.Messaging
{
    #region MessageTypeTokenMap

    /// <summary>
    /// The private constructor stops instances from being created, so the class is used only
    /// through its static GetTokens.
    /// </summary>
    internal class MessageTypeTokenMap
    {
        #region Private Constructors

        private MessageTypeTokenMap()
        {
        }

        #endregion Private Constructors

        #region Public Methods
        public static List<string> GetTokens(EkEnumeration.EmailMessageTypes messageType)
        {
            // System message ones are applied to everything, then by message type:
            // blog comment ones
            // community group ones
            // content ones
            // direct object ones
            // discussion ones
            // message board ones
            // micro message ones
            // subject ones
            // web event ones

            List<MessageTemplateData> messageTemplateDatas = new List<MessageTemplateData>();

            // Always add
            messageTemplateDatas.Add(new SystemMessageData()); // Always add

            // The order in which objects are added decides the order of the returned tokens,
            // because GetTokensFromFormatters appends each object's list in turn.
            switch (messageType)
            {
                #region Content Messages

                // The three content "ready" types produce system, subject-user, content, then
                // community-group tokens.
                case EkEnumeration.EmailMessageTypes.CheckedInContentMenusReady: // All imply content/user/"local site"
                case EkEnumeration.EmailMessageTypes.CheckedInContentReady:
                case EkEnumeration.EmailMessageTypes.CheckedInContentPages:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new ContentMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData()); // This one makes no sense... but it is consistent with saveLegacyTemplate
                    break;

                #endregion Content Messages - DONE

                #region Community Group Messages

                // These get the same four sources as the content types but with community-group
                // tokens before content tokens, so the token order differs.
                case EkEnumeration.EmailMessageTypes.CheckedInGroupsMenusReady: // All implement communityGroup/user
                case EkEnumeration.EmailMessageTypes.CheckedInGroupsReady:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    messageTemplateDatas.Add(new ContentMessageData()); // This one makes no sense... but it is consistent with saveLegacyTemplate
                    break;

                #endregion Community Group Messages - DONE

                #region Community Dashboard Messages

                // Dashboard types add subject-user and community-group tokens but no content
                // tokens.
                case EkEnumeration.EmailMessageTypes.CommunityDashboardReady: // subject/user/communityGroup
                case EkEnumeration.EmailMessageTypes.CommunityDashboardMenusReady:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    break;

                #endregion Community Dashboard Messages

                #region Direct Object Messages

                // MicroblogReady uses direct-object user tokens, while MicroblogPageMenusReady
                // below uses micro-message tokens.
                case EkEnumeration.EmailMessageTypes.MicroblogReady: // subject/user/directObject
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new DirectObjectUserMessageData());
                    break;

                #endregion Direct Object Messages

                #region Message Board Messages

                // Message-board types combine subject-user, direct-object user and message-board
                // tokens, after the system tokens.
                case EkEnumeration.EmailMessageTypes.CommunityMessageBoardMenusReady: // These 2 implement subject/user/directobject/messageboard
                case EkEnumeration.EmailMessageTypes.CommunityMessageBoardReady:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new DirectObjectUserMessageData());
                    messageTemplateDatas.Add(new MessageBoardMessageData());
                    break;

                // Forum types put content tokens in place of direct-object tokens, then add
                // message-board tokens.
                case EkEnumeration.EmailMessageTypes.ForumReady: //  subject/user/content/messageboard
                case EkEnumeration.EmailMessageTypes.ForumPageMenusReady:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new ContentMessageData());
                    messageTemplateDatas.Add(new MessageBoardMessageData());
                    break;

                // Group forums use community-group tokens where plain forums use content tokens.
                case EkEnumeration.EmailMessageTypes.GroupForumMenusReady:  // subject/user/communityGroup/messageBoard
                case EkEnumeration.EmailMessageTypes.GroupForumReady:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    messageTemplateDatas.Add(new MessageBoardMessageData());
                    break;

                #endregion Message Board Messages - DONE

                #region Micro Message Messages

                // Only subject-user and micro-message tokens are added here, after the system
                // tokens.
                case EkEnumeration.EmailMessageTypes.MicroblogPageMenusReady: // subject/user/microMessage
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new MicroMessageMessageData());
                    break;

                #endregion Micro Message Messages - DONE

                #region Subject User Content Messages

                // These three unrelated types share the same set: system, subject-user and content
                // tokens.
                case EkEnumeration.EmailMessageTypes.BlogPagesReady: // subject/user/content
                case EkEnumeration.EmailMessageTypes.ContentRequiresApproval:
                case EkEnumeration.EmailMessageTypes.IndividualTranslationWorkCompleted:
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new ContentMessageData());
                    break;

                #endregion

                #region Blog Comment Messages

                // Blog-comment tokens come first here, so they are listed right after the system
                // tokens and before community-group and subject-user tokens.
                case EkEnumeration.EmailMessageTypes.NewBlogComment: // blogComment/communityGroup/subject/user
                    messageTemplateDatas.Add(new BlogCommentMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                // The same as NewBlogComment but without community-group tokens.
                case EkEnumeration.EmailMessageTypes.NewBlogCommentNoCommunity: // blogComment/subject/user
                    messageTemplateDatas.Add(new BlogCommentMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                #endregion
                #region Discussion Topic Messages

                // Discussion tokens are added before subject-user tokens in all four discussion
                // cases, so the subject-user tokens always come last.
                case EkEnumeration.EmailMessageTypes.NewGroupDiscussionTopic: // user/discussionTopic
                    messageTemplateDatas.Add(new DiscussionTopicMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                // Reply notifications add reply tokens after the topic tokens.
                case EkEnumeration.EmailMessageTypes.NewGroupDiscussionTopicReply: // user/discussionTopic/discussionTopicReply
                    messageTemplateDatas.Add(new DiscussionTopicMessageData());
                    messageTemplateDatas.Add(new DiscussionTopicReplyMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                // The "Initial" variants add community-group tokens ahead of the discussion
                // tokens.
                case EkEnumeration.EmailMessageTypes.NewGroupDiscussionTopicInitial: // user/communityGroup/discussionTopic
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    messageTemplateDatas.Add(new DiscussionTopicMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                // This is the largest set in the map: system, community-group, topic, reply and
                // subject-user tokens.
                case EkEnumeration.EmailMessageTypes.NewGroupDiscussionTopicReplyInitial: // user/communityGroup/discussionTopic/discussionTopicReply
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    messageTemplateDatas.Add(new DiscussionTopicMessageData());
                    messageTemplateDatas.Add(new DiscussionTopicReplyMessageData());
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    break;

                #endregion

                #region Webevent classes - Custom handled

                // Confirmed registrations, whether site or community, add subject-user and
                // web-event tokens.
                case EkEnumeration.EmailMessageTypes.SiteRegistrationConfirmed:  // subject/user/webEvent
                case EkEnumeration.EmailMessageTypes.CommunityRegisterationConfirmed: // subject/user/webEvent
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new WebEventMessageData());
                    break;

                // Pending registrations also add community-group tokens, after the web-event
                // tokens.
                case EkEnumeration.EmailMessageTypes.SiteRegistrationPending: // subject/user/webEvent/communityGroup
                case EkEnumeration.EmailMessageTypes.CommunityRegisterationPending: // subject/user/webEvent/communityGroup
                    messageTemplateDatas.Add(new SubjectUserMessageData());
                    messageTemplateDatas.Add(new WebEventMessageData());
                    messageTemplateDatas.Add(new CommunityGroupMessageData());
                    break;

                #endregion Webevent
                #region System Only

                // Clear removes the system tokens added earlier, so these types return only
                // blog-comment tokens.
                case EkEnumeration.EmailMessageTypes.NewBlogCommentNoCommunitySystemOnly: // just blogComment
                    messageTemplateDatas.Clear();
                    messageTemplateDatas.Add(new BlogCommentMessageData());
                    break;

                case EkEnumeration.EmailMessageTypes.NewBlogCommentSystemOnly: // just blog comment
                    messageTemplateDatas.Clear();
                    messageTemplateDatas.Add(new BlogCommentMessageData());
                    break;

                // After Clear the list is empty, so GetTokens returns an empty list for this type,
                // not null.
                case EkEnumeration.EmailMessageTypes.ResetPasswordRequest: // Nothing
                    messageTemplateDatas.Clear();         // No system only tokens
                    break;

                // Like ResetPasswordRequest, this returns an empty token list.
                case EkEnumeration.EmailMessageTypes.UserRegistration: // nothing
                    messageTemplateDatas.Clear();         // No system only tokens
                    break;

                #endregion System Only - Done
            }

            // The chosen template-data objects are flattened into one list of token strings.
            return GetTokensFromFormatters(messageTemplateDatas);
        }

        #endregion Public Methods

        /// <summary>
        /// Concatenates each object's GetTokenList result in list order. An empty input list gives
        /// an empty result.
        /// </summary>
        private static List<string> GetTokensFromFormatters(List<MessageTemplateData> messageTemplateDataList)
        {
            List<string> tokens = new List<string>();

            foreach (MessageTemplateData messageTemplateData in messageTemplateDataList)
            {
                // AddRange keeps every entry, duplicates included, so the result can be longer
                // than the number of distinct tokens.
                tokens.AddRange(messageTemplateData.GetTokenList());
            }
            return tokens;
        }
    }

    #endregion MessageTypeTokenMap
}
