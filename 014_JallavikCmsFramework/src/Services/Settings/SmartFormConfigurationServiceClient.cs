/*
 * Forwards ISmartFormConfigurationManager calls for smart form configuration records to the
 * SmartFormConfigurationService.svc endpoint through the inherited ServiceInstance. Every method
 * wraps one service call in try and calls CloseService in finally, so the close runs on return or
 * exception. Add copies the new Id onto the caller's object. GetList passes a local copy of the
 * criteria by ref and copies only the total record count back, and the ref-based interface member
 * reuses GetList.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class SmartFormConfigurationServiceClient : ServiceClient<ISmartFormConfigurationManager>, ISmartFormConfigurationManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public SmartFormConfigurationServiceClient()
            : base("SmartFormConfigurationService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and adds the authentication
        /// token.
        /// </summary>
        public SmartFormConfigurationServiceClient(string authenticationToken)
            : base("SmartFormConfigurationService.svc", authenticationToken)
        {
        }

        public SmartFormConfigurationData Add(SmartFormConfigurationData smartFormCongigurationData)
        {
            try
            {
                SmartFormConfigurationData data = ServiceInstance.Add(smartFormCongigurationData);
                // Copies the id the service assigned onto the caller's object, so that instance
                // can be used for later Update or Delete by id. A null result throws here, and
                // CloseService still runs.
                smartFormCongigurationData.Id = data.Id;
                return data;
            }
            finally
            {
                CloseService();
            }
        }

        public SmartFormConfigurationData Update(SmartFormConfigurationData smartFormCongigurationData)
        {
            try
            {
                return ServiceInstance.Update(smartFormCongigurationData);
            }
            finally
            {
                CloseService();
            }
        }

        public void Delete(long id)
        {
            try
            {
                ServiceInstance.Delete(id);
            }
            finally
            {
                CloseService();
            }
        }

        public SmartFormConfigurationData GetItem(long id)
        {
            try
            {
                return ServiceInstance.GetItem(id);
            }
            finally
            {
                CloseService();
            }
        }

        public List<SmartFormConfigurationData> GetList(SmartFormConfigurationCriteria criteria)
        {
            try
            {
                SmartFormConfigurationCriteria criterion = criteria;
                // A local is passed by ref, so the caller's variable is not replaced. Only
                // TotalRecords from the returned criteria is copied back, so both PagingInfo
                // objects must be non-null.
                List<SmartFormConfigurationData> getlist = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;
                return getlist;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that calls GetList rather than forwarding the ref, so only
        /// TotalRecords on the caller's criteria changes.
        /// </summary>
        List<SmartFormConfigurationData> ISmartFormConfigurationManager.GetListRef(ref SmartFormConfigurationCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Returns the service's index field list for the configuration id as is, with no filtering
        /// in this client.
        /// </summary>
        public List<SmartFormIndexFieldData> GetXmlSearchFieldData(long id)
        {
            try
            {
                return ServiceInstance.GetXmlSearchFieldData(id);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation, so both views
        /// share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }
    }
}
