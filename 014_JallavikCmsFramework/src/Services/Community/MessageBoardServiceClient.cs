/*
 * Implements IMessageBoardManager over the service for "MessageBoardService.svc". Each method
 * forwards one call inside try/finally and closes the service in the finally block, so a batch
 * call such as Delete(List) or Approve(List) is a single service call. Add copies the new Id back
 * onto the argument. GetList passes its criteria by ref and copies the reported total record count
 * into the caller's PagingInfo. The explicit GetListRef routes through GetList. No other method
 * changes its arguments.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Community
{
    public class MessageBoardServiceClient : ServiceClient<IMessageBoardManager>, IMessageBoardManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public MessageBoardServiceClient()
            : base("MessageBoardService.svc")
        {
        }

        public MessageBoardServiceClient(string authenticationToken)
            : base("MessageBoardService.svc", authenticationToken)
        {
        }

        public MessageBoardData Add(MessageBoardData messageBoardData)
        {
            try
            {
                var result = this.ServiceInstance.Add(messageBoardData);
                // The service's result is not assumed to be the object passed in. Copying the Id
                // lets the caller's MessageBoardData identify the stored message afterwards.
                messageBoardData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public MessageBoardData Update(MessageBoardData messageBoardData)
        {
            try
            {
                return this.ServiceInstance.Update(messageBoardData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This overload passes an object id with its MessageBoardObjectType instead of a single
        /// message id. The single-id, object and list overloads each reach the matching service
        /// overload.
        /// </summary>
        public void Delete(long objectId, EkEnumeration.MessageBoardObjectType objectType)
        {
            try
            {
                this.ServiceInstance.Delete(objectId, objectType);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(List<long> ids)
        {
            try
            {
                // The list is sent as given in one call. An empty or null list is not checked or
                // filtered here.
                this.ServiceInstance.Delete(ids);
            }
            finally
            {
                this.CloseService();
            }
        }

        public MessageBoardData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MessageBoardData> GetList(MessageBoardCriteria criteria)
        {
            try
            {
                // The local may be replaced through ref by the service. The caller's own criteria
                // then receives the total record count from whichever object came back.
                var internalCriteria = criteria;
                var result = ((IMessageBoardManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList, so the caller's ref variable keeps its original object and gets
        /// the total through the copy-back.
        /// </summary>
        List<MessageBoardData> IMessageBoardManager.GetListRef(ref MessageBoardCriteria criteria)
        {
            return this.GetList(criteria);
        }

        public void Approve(long id)
        {
            try
            {
                this.ServiceInstance.Approve(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Approve(List<long> ids)
        {
            try
            {
                // Like Delete(List), this sends all ids in one call rather than looping over
                // Approve(long).
                this.ServiceInstance.Approve(ids);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MessageBoardData> GetReplyList(long id)
        {
            try
            {
                return this.ServiceInstance.GetReplyList(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MessageBoardData> GetUnapprovedList(EkEnumeration.MessageBoardObjectType objectType, long objectId, PagingInfo paging)
        {
            try
            {
                // The paging object is passed as is, and nothing is copied back into it after the
                // call, unlike GetList.
                return this.ServiceInstance.GetUnapprovedList(objectType, objectId, paging);
            }
            finally
            {
                this.CloseService();
            }
        }

        public bool IsUserMessageBoardAdmin(long objectId, EkEnumeration.MessageBoardObjectType objectType, long userId)
        {
            try
            {
                // The argument order here is objectId, objectType, userId. GetUnapprovedList takes
                // objectType before objectId, so the two are easy to swap by mistake.
                return this.ServiceInstance.IsUserMessageBoardAdmin(objectId, objectType, userId);
            }
            finally
            {
                this.CloseService();
            }
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
