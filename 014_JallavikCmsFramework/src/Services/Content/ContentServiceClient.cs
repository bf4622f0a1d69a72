/*
 * Implements IContentManager over the service for "ContentService.svc". Each method forwards a
 * single call, and most wrap it in try/finally so CloseService runs on success and on exception.
 * This covers creation and saving, the check-out, submit, approve, decline and cancel workflow,
 * taxonomy assignment, moving and copying, history and revisions. There are four GetList
 * overloads. Those taking ContentCriteria or one of its metadata, taxonomy or collection variants
 * all go through GetListRef and copy the total record count back. The one taking
 * Criteria<ContentProperty> is forwarded directly.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Content
{
    public class ContentServiceClient : ServiceClient<IContentManager>, IContentManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public ContentServiceClient()
            : base("ContentService.svc")
        {
        }

        public ContentServiceClient(string authenticationToken)
            : base("ContentService.svc", authenticationToken)
        {
        }

        public ContentData Add(ContentData contentData)
        {
            try
            {
                var result = this.ServiceInstance.Add(contentData);
                // The result may be a new instance, so the service-assigned Id is copied onto the
                // caller's ContentData for later Update, Checkout or Delete calls.
                contentData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentData Update(ContentData contentData)
        {
            try
            {
                return this.ServiceInstance.Update(contentData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentData Save(ContentData contentData)
        {
            try
            {
                // Unlike Add, Save copies nothing back onto its argument. A caller that needs an
                // Id assigned by the service must read it from the returned ContentData.
                return this.ServiceInstance.Save(contentData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public string GetHtmlDifference(string oldHtml, string newHtml)
        {
            try
            {
                // Both HTML strings go to the service as given, and its string result is returned.
                // No comparison happens in this client.
                return this.ServiceInstance.GetHtmlDifference(oldHtml, newHtml);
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

        public void Checkout(long contentId)
        {
            try
            {
                // Checkout, CheckIn, Submit, Approve, Decline and Cancel each send one call with
                // the content id and close the service afterwards. A sequence such as Checkout
                // then CheckIn is therefore two separate service calls, and only the caller keeps
                // them in order.
                this.ServiceInstance.Checkout(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void CheckIn(long contentId)
        {
            try
            {
                this.ServiceInstance.CheckIn(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Submit(long contentId)
        {
            try
            {
                this.ServiceInstance.Submit(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Approve(long contentId)
        {
            try
            {
                this.ServiceInstance.Approve(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Decline(long contentId, string reason)
        {
            try
            {
                // The reason text is forwarded unchanged and is not checked here for null or
                // empty.
                this.ServiceInstance.Decline(contentId, reason);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Cancel(long contentId)
        {
            try
            {
                this.ServiceInstance.Cancel(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void AssignTaxonomy(long contentId, long categoryId)
        {
            try
            {
                // AssignTaxonomy and RemoveTaxonomy take the same contentId and categoryId pair,
                // and each forwards it in one call.
                this.ServiceInstance.AssignTaxonomy(contentId, categoryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void RemoveTaxonomy(long contentId, long categoryId)
        {
            try
            {
                this.ServiceInstance.RemoveTaxonomy(contentId, categoryId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void MoveContent(List<long> contentIds, long folderId)
        {
            try
            {
                // The whole id list is moved in one call to the target folder. An empty or null
                // list is passed on rather than skipped.
                this.ServiceInstance.MoveContent(contentIds, folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public long CopyContent(long contentId, long folderId, long languageId, bool isPublish)
        {
            try
            {
                // Returns the long the service gives back without checking it. languageId and
                // isPublish are forwarded unchanged.
                return this.ServiceInstance.CopyContent(contentId, folderId, languageId, isPublish);
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentData GetItem(long id, bool returnMetadata = false)
        {
            try
            {
                // returnMetadata is passed on as given. A call written as GetItem(id) sends false.
                return this.ServiceInstance.GetItem(id, returnMetadata);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentData> GetList(ContentCriteria criteria)
        {
            try
            {
                // The service may replace the criteria through ref. The total from what comes back
                // is written into the caller's own PagingInfo, so paging code that reads its
                // original criteria sees the count.
                var internalCriteria = criteria;
                var result = ((IContentManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList, so the caller's ref variable is not reassigned and gets the total
        /// through the copy-back.
        /// </summary>
        List<ContentData> IContentManager.GetListRef(ref ContentCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// This overload is reachable only through an IContentManager reference. It forwards the
        /// generic criteria directly, and unlike the ContentCriteria overloads it copies no total
        /// record count back.
        /// </summary>
        List<ContentData> IContentManager.GetList(Criteria<ContentProperty> criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentData> GetList(ContentMetadataCriteria criteria)
        {
            try
            {
                // The metadata criteria is converted to ContentCriteria so it can share the
                // GetListRef path. Afterwards the total is written to the PagingInfo of the
                // metadata criteria the caller holds, not only to the converted value.
                ContentCriteria internalCriteria = criteria;
                var result = ((IContentManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentData> GetList(ContentTaxonomyCriteria criteria)
        {
            try
            {
                // Taxonomy criteria take the same conversion and copy-back, so the caller's
                // ContentTaxonomyCriteria carries the total after the call.
                ContentCriteria internalCriteria = criteria;
                var result = ((IContentManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentData> GetList(ContentCollectionCriteria criteria)
        {
            try
            {
                // Collection criteria follow the same path, so all three specialised GetList
                // overloads report totals the same way.
                ContentCriteria internalCriteria = criteria;
                var result = ((IContentManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<TaxonomyData> GetAssignedTaxonomyList(long contentId, int languageId)
        {
            try
            {
                // languageId is an int here, while CopyContent takes a long. Callers passing a
                // long must narrow it.
                return this.ServiceInstance.GetAssignedTaxonomyList(contentId, languageId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentData GetContentByHistoryId(long historyId)
        {
            try
            {
                return this.ServiceInstance.GetContentByHistoryId(historyId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentHistoryData> GetHistoryList(long contentId)
        {
            try
            {
                return this.ServiceInstance.GetHistoryList(contentId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentRevisionData> GetContentRevisionList(ContentRevisionCriteria criteria)
        {
            try
            {
                // The revision criteria is passed as is, and no paging total is copied back into
                // it after the call.
                return this.ServiceInstance.GetContentRevisionList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }


        public void UpdateContentMetadata(long contentId, long metadataId, string metaValue)
        {
            this.ServiceInstance.UpdateContentMetadata(contentId, metadataId, metaValue);
        }


            public bool DoesPrivateContentExist(Criteria<ContentProperty> criteria)
        {
            try
            {
                // Returns the service's bool for the same Criteria<ContentProperty> type that the
                // explicit GetList overload accepts.
                return this.ServiceInstance.DoesPrivateContentExist(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Maps ICmsObject.RequestInformation onto the base class property, so setting it through
        /// the interface changes the value the base client holds.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
