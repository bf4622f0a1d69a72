/*
 * Wraps IPrivateMessageManager calls for PrivateMessageService.svc. Each public method makes one
 * call on ServiceInstance and runs CloseService in a finally block. Send copies the returned Id
 * onto the message the caller passed in. GetList copies the service's record total back onto the
 * caller's criteria, and the interface's GetListRef goes through GetList.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class PrivateMessageServiceClient : ServiceClient<IPrivateMessageManager>, IPrivateMessageManager
    {
        /// <summary>
        /// Unity's constructor, passing only the service path.
        /// </summary>
        [InjectionConstructor]
        public PrivateMessageServiceClient() : 
                base("PrivateMessageService.svc")
        {
        }

        public PrivateMessageServiceClient(String authenticationToken) : 
                base("PrivateMessageService.svc", authenticationToken)
        {
        }

        public PrivateMessageData Send(PrivateMessageData privateMessageData)
        {
            try
            {
                // Send plays the role that Add plays in the other clients. The returned object
                // must be non-null, because its Id is copied onto privateMessageData.
                var data = this.ServiceInstance.Send(privateMessageData);

                privateMessageData.Id = data.Id;

                return data;
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 id)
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
        /// MarkRead and MarkUnread send only the message id and return nothing.
        /// </summary>
        public void MarkRead(Int64 messageId)
        {
            try
            {
                this.ServiceInstance.MarkRead(messageId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void MarkUnread(Int64 messageId)
        {
            try
            {
                this.ServiceInstance.MarkUnread(messageId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public PrivateMessageData GetItem(Int64 id)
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

        public List<PrivateMessageData> GetList(PrivateMessageCriteria criteria)
        {
            try
            {
                // Separate variable so that the service may swap the criteria instance without
                // affecting the caller's reference.
                var outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Only TotalRecords moves back. With 8 messages found,
                // criteria.PagingInfo.TotalRecords becomes 8.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Forwards to GetList, so interface callers keep their own criteria reference and still
        /// get the total.
        /// </summary>
        List<PrivateMessageData> IPrivateMessageManager.GetListRef(ref PrivateMessageCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject property sharing the base's RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
