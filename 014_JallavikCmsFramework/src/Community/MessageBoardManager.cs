/*
 * Exposes message boards by forwarding calls to a message board service: adding, updating,
 * deleting, approving and listing entries, reading replies, listing unapproved entries and
 * checking admin rights. Every public method logs any exception through EkException.LogException
 * and rethrows it unchanged. The service is created from RequestInformation on first use and
 * reused by later calls on this instance.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using static Jallavik.Cms.ObjectFactory;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Community
{
    /// <summary>
    /// Provides access to MessageBoards.
    /// </summary>
    public class MessageBoardManager : CmsApi<MessageBoardManager>
    {
        /// <summary>
        /// Null until MessageBoardManagerService is first read, then reused.
        /// </summary>
        private IMessageBoardManager _messageBoardManagerService;

        public MessageBoardManager()
            : base()
        {
        }

        public MessageBoardManager(Jallavik.Cms.Framework.ApiAccessMode mode)
            : base(mode)
        {
        }

        protected IMessageBoardManager MessageBoardManagerService
        {
            get
            {
                // Caches on first access, so RequestInformation is read only once for this
                // manager.
                if (_messageBoardManagerService == null)
                    return _messageBoardManagerService = ObjectFactory.GetMessageBoardManager(RequestInformation);
                else
                    return _messageBoardManagerService;
            }
        }

        public MessageBoardData Add(MessageBoardData messageBoardData)
        {
            try
            {
                return MessageBoardManagerService.Add(messageBoardData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public MessageBoardData Update(MessageBoardData messageBoardData)
        {
            try
            {
                return MessageBoardManagerService.Update(messageBoardData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Delete has three overloads: one id, an object id with its object type, and a list of
        /// ids. A bare Delete(null) binds to the list form, because long cannot take null and the
        /// other form needs two arguments.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                MessageBoardManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Object id first, then its type, as in IsUserMessageBoardAdmin. GetUnapprovedList takes
        /// the same two in the opposite order, but an enum and a long do not convert into each
        /// other implicitly, so a swap there fails to compile.
        /// </summary>
        public void Delete(long objectId, EkEnumeration.MessageBoardObjectType objectType)
        {
            try
            {
                MessageBoardManagerService.Delete(objectId, objectType);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The list is forwarded as given, so an empty list reaches the service unchanged.
        /// </summary>
        public void Delete(List<long> ids)
        {
            try
            {
                MessageBoardManagerService.Delete(ids);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public MessageBoardData GetItem(long id)
        {
            try
            {
                return MessageBoardManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<MessageBoardData> GetList(MessageBoardCriteria criteria)
        {
            try
            {
                return MessageBoardManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Approve(long id)
        {
            try
            {
                MessageBoardManagerService.Approve(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// The batch form of Approve. Like the batch Delete, it forwards the list without checking
        /// it.
        /// </summary>
        public void Approve(List<long> ids)
        {
            try
            {
                MessageBoardManagerService.Approve(ids);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns the service's reply list for the given id unchanged.
        /// </summary>
        public List<MessageBoardData> GetReplyList(long id)
        {
            try
            {
                return MessageBoardManagerService.GetReplyList(id);     
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// paging is forwarded as given, and a null value is left to the service.
        /// </summary>
        public List<MessageBoardData> GetUnapprovedList(EkEnumeration.MessageBoardObjectType objectType, long objectId, PagingInfo paging)
        {
            try
            {
                return MessageBoardManagerService.GetUnapprovedList(objectType, objectId, paging);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Takes the object id and type, then the user id, and returns the service's answer
        /// unchanged.
        /// </summary>
        public bool IsUserMessageBoardAdmin(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            try
            {
                return MessageBoardManagerService.IsUserMessageBoardAdmin(objectId, objectType, userId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
