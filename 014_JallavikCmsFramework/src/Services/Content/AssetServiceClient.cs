/*
 * Implements IAssetManager over the service for "AssetService.svc". Each method forwards one call
 * and closes the service in a finally block. Add and Update also catch every exception from their
 * call and throw a new plain Exception with a fixed message about WCF mode. The original exception
 * is not attached as the inner exception. Add copies the service-assigned Id back onto the asset.
 * GetList copies the total record count back into the caller's PagingInfo.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Content
{
    public class AssetServiceClient : ServiceClient<IAssetManager>, IAssetManager
    {
        
        [Microsoft.Practices.Unity.InjectionConstructor()]
        public AssetServiceClient()
            : base("AssetService.svc")
        {
        }

        public AssetServiceClient(string authenticationToken)
            : base("AssetService.svc", authenticationToken)
        {
        }

        public ContentAssetData Add(ContentAssetData asset)
        {
            try
            {
                var result = this.ServiceInstance.Add(asset);
                // The returned asset may be a separate object, so the Id is written onto the
                // caller's instance for later Update or Delete calls.
                asset.Id = result.Id;
                return result;
            }
            catch
            {
                // Every exception type is caught, so callers see only this Exception and cannot
                // catch the original type. The finally below still runs after this throw.
                throw new Exception("WCF mode is Not supported for this call.");
            }
            finally
            {
                this.CloseService();
            }
        }

        public ContentAssetData Update(ContentAssetData asset)
        {
            try
            {
                return this.ServiceInstance.Update(asset);
            }
            catch
            {
                throw new Exception("WCF mode is Not supported for this call.");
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

        public ContentAssetData GetItem(long id, bool returnMetadata = false)
        {
            try
            {
                // returnMetadata is forwarded unchanged. A call written as GetItem(id) sends
                // false.
                return this.ServiceInstance.GetItem(id, returnMetadata);
            }
            finally
            {
                this.CloseService();
            }
        }

        public List<ContentAssetData> GetList(AssetCriteria criteria)
        {
            try
            {
                var internalCriteria = criteria;
                // The criteria may be replaced through ref. The total from whatever comes back is
                // written into the PagingInfo of the criteria object the caller passed in.
                var result = ((IAssetManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList, which does not reassign the caller's variable.
        /// </summary>
        List<ContentAssetData> IAssetManager.GetListRef(ref AssetCriteria criteria)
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
