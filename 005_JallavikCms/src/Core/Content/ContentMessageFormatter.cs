/*
 * Turns an activity record into message text by finding the content the activity refers to and
 * substituting its values into the template through ProcessTemplate. The activity type decides how
 * the content id is found. It is either the activity's object id itself or, for comments, the
 * ObjectId of a message board entry, stepping once from a reply to the comment it answers.
 * Content, task and message board reads run under the internal admin id, and content is cached per
 * instance by content id and language. Documents under workspace paths get their Quicklink
 * rewritten to point at the user or group community template.
 */
using System;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.Common.EkEnumeration;
using ActivityType = Jallavik.Cms.Common.EkEnumeration.ActivityType;
using Jallavik.Cms.Community;

using Microsoft.Practices.EnterpriseLibrary.Validation;
using Microsoft.Practices.EnterpriseLibrary.Validation.Validators;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Messaging.MessageFormatting;
using Jallavik.Cms.Messaging;
using System.Collections.Generic;

namespace Jallavik.Cms.Core.Content
{
    public class ContentMessageFormatter : MessageFormatter
    {
        /// <summary>
        /// Used as both caller and user id for the content, message board and task reads, so those
        /// reads run as the internal admin rather than as the current user.
        /// </summary>
        private const long AdminUserId = EkConstants.InternalAdmin;

        public override string Format(ActivityData activityData, int languageId, string messageTemplate)
        {
            ContentData contentData = null;
            ContentMessageData contentMessageData = null;
			switch ((ActivityType)activityData.ActivityTypeId)
			{
				case ActivityType.GroupBlogPost:
				case ActivityType.BlogPost:
				case ActivityType.AssetAdd:
				case ActivityType.AssetUpdate:
					// For posts and assets the activity's object id is the content id itself.
					contentData = GetContent(activityData.ObjectId, languageId);
					contentMessageData = new ContentMessageData(contentData);
					messageTemplate = ProcessTemplate(contentMessageData, messageTemplate);
					break;
                case ActivityType.GroupDocumentComment:
                case ActivityType.DocumentComment:
                case ActivityType.ContentComment:
                    MessageBoardData messageBoardEntry;
                    IMessageBoard messageBoardRef = ObjectFactory.GetMessageBoard();
                    messageBoardRef.RequestInformation.CallerId = AdminUserId;
                    messageBoardRef.RequestInformation.UserId = AdminUserId;
                    // Here the activity's object id names a message board entry, and that entry's
                    // ObjectId is the item it is attached to.
                    messageBoardEntry = messageBoardRef.GetMessageBoardEntry(activityData.ObjectId, 0, MessageBoardObjectType.Comment, false, AdminUserId);
                    if (messageBoardEntry != null)
                    {
                        // A reply's ObjectId points at the comment it answers, so one more lookup
                        // yields that comment, whose ObjectId is then the content id. Only one
                        // level is followed.
                        if(messageBoardEntry.ObjectType == MessageBoardObjectType.Reply)
                        {
                            messageBoardEntry = messageBoardRef.GetMessageBoardEntry(messageBoardEntry.ObjectId, 0, MessageBoardObjectType.Comment, false, AdminUserId);
                        }
                        if (messageBoardEntry != null)
                        {
                            contentData = GetContent(messageBoardEntry.ObjectId, languageId);
                            if (contentData != null)
                            {
                                // Only workspace paths that also contain a '_u/' or '_g/' segment
                                // have their Quicklink rewritten. Other commented content keeps
                                // its own link.
                                if (contentData.Path.Contains("/Workspace/"))
                                {
                                    if (contentData.Path.Contains("_u/") || contentData.Path.Contains("_g/"))
                                    {
                                        ProcessWorkspaceDocument(activityData, contentData);
                                    }
                                }
                                contentMessageData = new ContentMessageData(contentData);
                                messageTemplate = ProcessTemplate(contentMessageData, messageTemplate);
                            }
                        }
                    }
                    break;
                case ActivityType.GroupDocument:
                case ActivityType.GroupDocumentApprove:
                case ActivityType.Document:
				case ActivityType.DocumentApprove:
                    contentData = GetContent(activityData.ObjectId, languageId);
                    // Document activities always go through ProcessWorkspaceDocument, which
                    // returns early for null content or content without asset data.
                    ProcessWorkspaceDocument(activityData, contentData);
					contentMessageData = new ContentMessageData(contentData);
					messageTemplate = ProcessTemplate(contentMessageData, messageTemplate);
					break;
            }
            
            return messageTemplate;
        }

        /// <summary>
        /// Returns content for one id and language. On a cache miss it queries the content manager
        /// as the admin user and takes the first matching item. The result is stored even when
        /// null, so a missing item is queried only once per instance: a second GetContent(42, 1033)
        /// returns the stored object or null without another query. Callers receive the cached
        /// instance itself, so any change they make is seen by later calls.
        /// </summary>
        protected ContentData GetContent(long contentId, long languageId)
		{
            if (_contentDictionary.ContainsKey(contentId) && _contentDictionary[contentId].ContainsKey(languageId))
            {
                return _contentDictionary[contentId][languageId];
            }
            EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            requestInfo.CallerId = AdminUserId;
            requestInfo.UserId = AdminUserId;
            IContentManager contentMgr = ObjectFactory.GetContent(requestInfo);
            ContentCriteria criteria = new ContentCriteria();
            criteria.AddFilter(ContentProperty.Id, CriteriaFilterOperator.EqualTo, contentId);
            criteria.AddFilter(ContentProperty.LanguageId, CriteriaFilterOperator.EqualTo, languageId);
            List<ContentData> contentList = contentMgr.GetList(criteria);
            ContentData contentData = null;
            if (contentList.Count > 0)
            {
                contentData = contentList[0];
            }
            if (!_contentDictionary.ContainsKey(contentId))
            {
                _contentDictionary.Add(contentId, new Dictionary<long, ContentData>());
            }
            if (!(_contentDictionary[contentId].ContainsKey(languageId)))
            {
                _contentDictionary[contentId].Add(languageId, contentData);
            }
            return contentData;
		}

        /// <summary>
        /// Points a workspace document's Quicklink at the community template of subtype Content.
        /// Group activity types pick the group template, and all other types pick the user
        /// template. The id is appended with '&amp;' when the template path already holds a query
        /// string and with '?' otherwise, so FileName 'doc.aspx?mode=1' with id 42 gives SitePath +
        /// 'doc.aspx?mode=1&amp;id=42'. If no matching template exists, the Quicklink is left as it
        /// was.
        /// </summary>
        protected void ProcessWorkspaceDocument(ActivityData activityData, ContentData contentData)
        {
            if (contentData == null || contentData.AssetData == null)
            {
                return;
            }
            TemplateType templateType = TemplateType.User;
            if (activityData.ActivityTypeId == (long)ActivityType.GroupDocument ||
                activityData.ActivityTypeId == (long)ActivityType.GroupDocumentApprove ||
                activityData.ActivityTypeId == (long)ActivityType.GroupDocumentComment)
            {
                templateType = TemplateType.Group;
            }

            TemplateData template = GetTemplate(templateType, TemplateSubType.Content);

            if (template != null)
            {
                EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
                contentData.Quicklink = requestInfo.SitePath + template.FileName;
                if (contentData.Quicklink.Contains("?"))
                {
                    contentData.Quicklink = contentData.Quicklink + "&id=" + contentData.Id;
                }
                else
                {
                    contentData.Quicklink = contentData.Quicklink + "?id=" + contentData.Id;
                }
            }
        }
        
        /// <summary>
        /// Returns the first community template of the given type whose SubType matches, or null
        /// when none does. This read does not set the admin ids.
        /// </summary>
        protected TemplateData GetTemplate(TemplateType type, TemplateSubType subType)
        {
            EkContent contentAPI = new EkContent(ObjectFactory.GetRequestInfoProvider().GetRequestInformation());
            TemplateData[] templates = contentAPI.GetCommunityTemplate(type);
            foreach (TemplateData item in templates)
            {
                if (item.SubType == subType)
                {
                    return item;
                }
            }
            return null;
        }

        /// <summary>
        /// Loads a task by id as the admin user and hands back whatever GetTaskByID returns. The
        /// callers in these formatters test the result for null.
        /// </summary>
        protected EkTask GetTask(long taskId)
		{
			EkRequestInformation requestInfo = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
            requestInfo.CallerId = AdminUserId;
            requestInfo.UserId = AdminUserId;
			EkTask task = new EkTask(requestInfo);
			EkTask result = task.GetTaskByID(taskId);
            return result;
		}

        /// <summary>
        /// Two-level cache mapping content id, then language id, to content or to null. It is kept
        /// per instance with no expiry.
        /// </summary>
        private Dictionary<long, Dictionary<long, ContentData>> _contentDictionary = new Dictionary<long, Dictionary<long, ContentData>>();
    }
}
