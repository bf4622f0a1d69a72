/*
 * Implements IMetadataTypeManager over the service for "MetadataTypeService.svc". Each method
 * forwards one call inside try/finally and closes the service in the finally block, so the close
 * runs whether the call returns or throws. Add copies the service-assigned Id onto the caller's
 * ContentMetaData. GetList passes its criteria by ref and copies the reported total record count
 * into the caller's PagingInfo. The explicit GetListRef routes back through GetList.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Content
{
    public class MetadataTypeServiceClient : ServiceClient<IMetadataTypeManager>, IMetadataTypeManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public MetadataTypeServiceClient()
            : base("MetadataTypeService.svc")
        {
        }

        public MetadataTypeServiceClient(string authenticationToken)
            : base("MetadataTypeService.svc", authenticationToken)
        {
        }

        public ContentMetaData Add(ContentMetaData metadataType)
        {
            try
            {
                var result = this.ServiceInstance.Add(metadataType);
                // The returned metadata type may be a separate instance. Copying the Id lets the
                // caller's object be used directly for a later Update or Delete.
                metadataType.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentMetaData Update(ContentMetaData metadataType)
        {
            try
            {
                return this.ServiceInstance.Update(metadataType);
            }
            finally
            {
                this.CloseService();
            }
        }

        public void Delete(long metadataTypeId)
        {
            try
            {
                this.ServiceInstance.Delete(metadataTypeId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentMetaData GetItem(long metadataTypeId)
        {
            try
            {
                return this.ServiceInstance.GetItem(metadataTypeId);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentMetaData> GetList(MetadataTypeCriteria criteria)
        {
            try
            {
                // The service's GetListRef may replace this local through ref. The caller's
                // criteria is updated only by copying TotalRecords from whatever object comes
                // back.
                var internalCriteria = criteria;
                var result = ((IMetadataTypeManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList with the value, so the caller's ref variable keeps its original
        /// criteria and gets the total through GetList's copy-back.
        /// </summary>
        List<ContentMetaData> IMetadataTypeManager.GetListRef(ref MetadataTypeCriteria criteria)
        {
            return this.GetList(criteria);
        }

        EkRequestInformation ICmsObject.RequestInformation
        {
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
