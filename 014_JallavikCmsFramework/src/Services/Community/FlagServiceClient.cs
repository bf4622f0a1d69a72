/*
 * Implements IFlagManager over the service for "FlagService.svc". Each method makes one forwarded
 * call inside try/finally and closes the service in the finally block. Add copies the
 * service-assigned Id onto the caller's ObjectFlagData. GetList passes the criteria by ref and
 * then copies the reported total record count into the caller's PagingInfo. The explicit
 * GetListRef routes back through GetList.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Community;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Community
{
    public class FlagServiceClient : ServiceClient<IFlagManager>, IFlagManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public FlagServiceClient()
            : base("FlagService.svc")
        {
        }

        public FlagServiceClient(string authenticationToken)
            : base("FlagService.svc", authenticationToken)
        {
        }

        public ObjectFlagData Add(ObjectFlagData objectFlagData)
        {
            try
            {
                var result = this.ServiceInstance.Add(objectFlagData);
                // The result may be a separate instance, so the Id is copied back. A caller
                // holding only its original ObjectFlagData can then use it for a later Update or
                // Delete.
                objectFlagData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        public ObjectFlagData Update(ObjectFlagData objectFlagData)
        {
            try
            {
                return this.ServiceInstance.Update(objectFlagData);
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

        public ObjectFlagData GetItem(long id)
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

        public List<ObjectFlagData> GetList(FlagCriteria criteria)
        {
            try
            {
                var internalCriteria = criteria;
                // The service may hand back a different criteria object through ref. Reading
                // TotalRecords from internalCriteria and writing it to criteria puts the count
                // where the caller looks for it.
                var result = ((IFlagManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Delegates to GetList, so the ref argument is never reassigned here.
        /// </summary>
        List<ObjectFlagData> IFlagManager.GetListRef(ref FlagCriteria criteria)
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
