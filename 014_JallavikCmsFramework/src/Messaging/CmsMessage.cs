using Jallavik.Cms;
using Jallavik.Cms.Common;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using Jallavik.Cms.Messaging;

namespace Jallavik.Cms.Framework.Messaging
{
    /// <summary>
    /// This class is used for managing CMS Message objects.
    /// </summary>
    /// <example>
    /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="CmsMessageMethods" lang="cs" />
    /// </example>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Settings.CmsMessageManager")]
    public class CmsMessage : CmsApi<CmsMessage>
    {
        ICmsMessage _messageService;

        /// <summary>
        /// Constructor that sets the account to the currently logged in user's context.
        /// </summary>
        public CmsMessage() { }

        /// <summary>
        /// Constructor allows account to be configured
        /// </summary>
        public CmsMessage(ApiAccessMode mode)
            : base(mode)
        { }

        /// <summary>
        /// Gets or sets the service object.
        /// </summary>
        protected ICmsMessage MessageService
        {
            get
            {
                if (_messageService == null)
                {
                    _messageService = ObjectFactory.GetCmsMessage(RequestInformation);
                }
                return _messageService;
            }
        }

        /// <summary>
        /// Adds a new CMS message via the Jallavik API.
        /// </summary>
        /// <param name="message">The message object to be added.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="AddMessage" lang="cs" />
        /// </example>
        public void Add(CmsMessageData message)
        {
            try
            {
                MessageService.Add(message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a CMS message via the Jallavik API.
        /// </summary>
        /// <param name="message">The updated message object.</param>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="UpdateMessage" lang="cs" />
        /// </example>
        public void Update(CmsMessageData message)
        {
            try
            {
                MessageService.Update(message);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Deletes an CMS message object via the Jallavik API.
        /// </summary>
        /// <param name="id">The id of the message to be deleted.</param>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="DeleteMessageByID" lang="cs" />
        /// </example>
        public void Delete(Int64 id)
        {
            try
            {
                MessageService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Retrieves a Message data object using its ID.
        /// </summary>
        /// <param name="id">The id of the message.</param>
        /// <returns>The Message object matching the ID.</returns>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="GetMessageByID" lang="cs" />
        /// </example>
        public CmsMessageData GetItem(Int64 id)
        {
            try
            {
                return MessageService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Retrieves a collection of message objects using the message ID.
        /// </summary>
        /// <param name="id">The id of the message.</param>
        /// <returns>A collection of message objects (updated via WYSIWYG Message layout), or Null if no matches found.</returns>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="GetMessageCollectionByMessageID" lang="cs" />
        /// </example>
        public CmsMessageDataCollection GetItemCollection(Int64 id)
        {
            try
            {
                return MessageService.GetItemCollection(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Retrieves a collection of message objects using the (message) type ID.
        /// </summary>
        /// <param name="messageTypeId">The id of the message type.</param>
        /// <returns>A collection of message objects (updated via WYSIWYG Message layout), or Null if no matches found.</returns>
        /// <example> 
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="GetMessagesCollectionByMessageType" lang="cs" />
        /// </example>
        public CmsMessageDataCollection GetDefaultItemByType(Int64 messageTypeId)
        {
            try
            {
                return MessageService.GetDefaultItemByType(messageTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Retrieves a list of Message objects based on the criteria provided.
        /// </summary>
        /// <param name="criteria"></param>
        /// <remarks>
        /// In most cases, this method should be used instead of the similarly named method in the Jallavik.Cms.MessageAPI class because this method is service-enabled and manages its own
        /// settings.
        /// </remarks>
        /// <example>
        /// <code source="CSHelp/CSHelp/ProjectExamples/API/Messaging/CmsMessage.cs" region="GetCMSMessagesList" lang="cs" />
        /// </example>
        public List<CmsMessageData> GetList(Criteria<CmsMessageProperty> criteria)
        {
            try
            {
                return MessageService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
