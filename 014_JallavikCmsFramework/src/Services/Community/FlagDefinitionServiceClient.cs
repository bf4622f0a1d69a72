/*
 * Internal client for IFlagDefinitionManager that forwards each call to the service for
 * "FlagDefinitionService.svc" and closes it in a finally block after every call. Add returns the
 * service's result without copying its Id onto the argument, so callers must read the Id from the
 * return value. GetList and the explicit GetListRef share one path, and the total record count
 * reaches the caller's criteria.
 */
using Jallavik.Cms.Common;
using Jallavik.Cms.Flag;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Services.Community
{
    internal class FlagDefinitionServiceClient : ServiceClient<IFlagDefinitionManager>, IFlagDefinitionManager
    {

        [Microsoft.Practices.Unity.InjectionConstructor()]
        public FlagDefinitionServiceClient()
            : base("FlagDefinitionService.svc")
        {
        }

        public FlagDefinitionServiceClient(string authenticationToken)
            : base("FlagDefinitionService.svc", authenticationToken)
        {
        }

        public FlagDefData Add(FlagDefData flagDefinitionData)
        {
            try
            {
                return this.ServiceInstance.Add(flagDefinitionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        public FlagDefData Update(FlagDefData flagDefinitionData)
        {
            try
            {
                return this.ServiceInstance.Update(flagDefinitionData);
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

        public FlagDefData GetItem(long id)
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

        public List<FlagDefData> GetList(FlagDefinitionCriteria criteria)
        {
            try
            {
                // The service's GetListRef may replace this local through ref, so the caller's
                // criteria is kept separately and gets the reported total copied into its own
                // PagingInfo afterwards.
                var internalCriteria = criteria;
                var result = ((IFlagDefinitionManager)this.ServiceInstance).GetListRef(ref internalCriteria);
                criteria.PagingInfo.TotalRecords = internalCriteria.PagingInfo.TotalRecords;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// A call through the ref form lands here and passes the value to GetList. The caller's
        /// variable keeps pointing at its original criteria object, and the total arrives through
        /// GetList's copy-back.
        /// </summary>
        List<FlagDefData> IFlagDefinitionManager.GetListRef(ref FlagDefinitionCriteria criteria)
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
