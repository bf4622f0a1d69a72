/*
 * Wraps IMicroMessage calls for MicromessageService.svc. Each public method makes one call on
 * ServiceInstance and closes in a finally block. GetList uses the shared copy-back of
 * PagingInfo.TotalRecords, and Add copies the returned Id onto the argument. The other list
 * methods take a PagingInfo but copy nothing back from it.
 */
namespace Jallavik.Cms.Framework.Services.Community
{
    using System;
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Community;
    using Microsoft.Practices.Unity;

    public class MicromessageServiceClient : ServiceClient<IMicroMessage>, IMicroMessage
    {
        /// <summary>
        /// Unity's constructor, service path only.
        /// </summary>
        [InjectionConstructor]
        public MicromessageServiceClient() : 
                base("MicromessageService.svc")
        {
        }

        public MicromessageServiceClient(String authenticationToken) : 
                base("MicromessageService.svc", authenticationToken)
        {
        }

        public List<MicroMessageData> GetList(Criteria<MicroMessageProperty> criteria)
        {
            try
            {
                // The type is spelled out because the criteria is the generic
                // Criteria<MicroMessageProperty>. It gives GetListRef a variable it may reassign.
                Criteria<MicroMessageProperty> outCriteria = criteria;

                var results = this.ServiceInstance.GetListRef(ref outCriteria);

                // Copies only the total back to the caller's PagingInfo. For example, 250 matching
                // messages leaves criteria.PagingInfo.TotalRecords at 250.
                criteria.PagingInfo.TotalRecords = outCriteria.PagingInfo.TotalRecords;

                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit interface entry that forwards to GetList and never reassigns the caller's ref
        /// variable.
        /// </summary>
        List<MicroMessageData> IMicroMessage.GetListRef(ref Criteria<MicroMessageProperty> criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// The paging argument is passed straight to the service. No totals are copied back here,
        /// unlike GetList. The same holds for the timeline, colleague and search lists below.
        /// </summary>
        public List<MicroMessageData> GetUserMessageList(PagingInfo paging, Int64 userID)
        {
            try
            {
                return this.ServiceInstance.GetUserMessageList(paging, userID);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MicroMessageData> GetTimeLineMessageList(PagingInfo paging, Int64 callerUserID)
        {
            try
            {
                return this.ServiceInstance.GetTimeLineMessageList(paging, callerUserID);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MicroMessageData> GetColleagueMessageList(PagingInfo paging, Int64 callerUserID)
        {
            try
            {
                return this.ServiceInstance.GetColleagueMessageList(paging, callerUserID);
            }
            finally
            {
                this.CloseService();
            }
        }

        public MicroMessageData GetItem(Int64 id)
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

        public MicroMessageData Add(MicroMessageData data)
        {
            try
            {
                // newData must be non-null, since its Id is copied onto data next.
                var newData = this.ServiceInstance.Add(data);

                data.Id = newData.Id;

                return newData;
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(Int64 Id)
        {
            try
            {
                this.ServiceInstance.Delete(Id);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MicroMessageData> GetReplyList(Int64 parentMessageId)
        {
            try
            {
                return this.ServiceInstance.GetReplyList(parentMessageId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Adds a reply from the parent id and plain text, and returns nothing. A caller who needs
        /// the reply can read it back with GetReplyList.
        /// </summary>
        public void AddReply(Int64 parentMessageId, String messageText)
        {
            try
            {
                this.ServiceInstance.AddReply(parentMessageId, messageText);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// All three arguments, including the integer time span, go to the service unchanged. The
        /// spam decision is made by the service, not here.
        /// </summary>
        public Boolean IsSpam(EkEnumeration.MicroMessageSpamControlType spamControlType, Int32 SpamTimeSpan, MicroMessageData data)
        {
            try
            {
                return this.ServiceInstance.IsSpam(spamControlType, SpamTimeSpan, data);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<MicroMessageData> GetSearchList(PagingInfo paging, String searchText)
        {
            try
            {
                return this.ServiceInstance.GetSearchList(paging, searchText);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Like every other method in this class, this call runs CloseService in its finally block.
        /// </summary>
        public Boolean IsFullTextSearchInstalled()
        {
            try
            {
                return this.ServiceInstance.IsFullTextSearchInstalled();
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject view of the inherited RequestInformation.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return RequestInformation; }
            set { RequestInformation = value; }
        }
    }
}
