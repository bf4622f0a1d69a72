/*
 * Forwards ICustomPropertyManager calls for user custom property records to the
 * CustomPropertyService.svc endpoint through the inherited ServiceInstance. Each method makes one
 * service call in try and calls CloseService in finally, so the close runs even when the call
 * throws. Add writes the new Id onto the caller's object. GetList copies the total record count
 * back onto the caller's criteria, and the ref-based interface member reuses GetList.
 */
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Settings;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Framework.Services.Settings
{
    public class CustomPropertyServiceClient : ServiceClient<ICustomPropertyManager>, ICustomPropertyManager
    {
        /// <summary>
        /// Empty constructor.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public CustomPropertyServiceClient()
            : base("CustomPropertyService.svc")
        {
        }
        /// <summary>
        /// Targets the same endpoint as the parameterless constructor and passes the authentication
        /// token on.
        /// </summary>
        public CustomPropertyServiceClient(string authenticationToken)
            : base("CustomPropertyService.svc", authenticationToken)
        {
        }

        public UserCustomPropertyData Add(UserCustomPropertyData userData)
        {
            try
            {
                UserCustomPropertyData data = ServiceInstance.Add(userData);
                // Copies the assigned Id onto the caller's userData, so that instance can be used
                // for later id-based calls without swapping in the result. A null result throws
                // here, and CloseService still runs.
                userData.Id = data.Id;
                return data;
            }
            finally
            {
                CloseService();
            }
        }

        public UserCustomPropertyData Update(UserCustomPropertyData userData)
        {
            try
            {
                return ServiceInstance.Update(userData);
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

        public UserCustomPropertyData GetItem(long id)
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

        public List<UserCustomPropertyData> GetList(CustomPropertyCriteria criteria)
        {
            try
            {
                CustomPropertyCriteria criterion = criteria;
                // Passes a local by ref; only TotalRecords from whatever criteria comes back is
                // copied to the caller, so both PagingInfo objects must be non-null.
                List<UserCustomPropertyData> getlist = ServiceInstance.GetListRef(ref criterion);
                criteria.PagingInfo.TotalRecords = criterion.PagingInfo.TotalRecords;
                return getlist;
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Explicit interface member that delegates to GetList, leaving the caller's criteria
        /// variable unreassigned.
        /// </summary>
        List<UserCustomPropertyData> ICustomPropertyManager.GetListRef(ref CustomPropertyCriteria criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Explicit ICmsObject member backed by the inherited RequestInformation.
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
