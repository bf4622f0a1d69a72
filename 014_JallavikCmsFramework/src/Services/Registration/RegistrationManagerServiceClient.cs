/*
 * Internal client that passes registration data to the RegistrationServiceDal.svc service through
 * the ServiceClient base. Add sends a RegistrationData record, and GetItem reads one back by its
 * string file id. Unity builds it with the parameterless constructor, and the second constructor
 * adds an authentication token.
 */
using Jallavik.Cms.BusinessObjects.Settings.Registration;
using Jallavik.Cms.Common;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Registration
{
    /// <summary>
    /// Registration DAL client that forwards registration data calls to the registration service.
    /// </summary>
    internal class RegistrationManagerServiceClient : ServiceClient<IRegistrationServiceDal>, IRegistrationServiceDal
    {
        [InjectionConstructor]
        public RegistrationManagerServiceClient()
            : base("RegistrationServiceDal.svc")
        {
        }

        public RegistrationManagerServiceClient(string authenticationToken)
            : base("RegistrationServiceDal.svc", authenticationToken)
        {
        }

        public void Add(RegistrationData data)
        {
            this.ServiceInstance.Add(data);
        }

        public RegistrationData GetItem(string fileId)
        {
            return this.ServiceInstance.GetItem(fileId);
        }

        #region ICmsObject

        /// <summary>
        /// Explicit ICmsObject member backed by the RequestInformation inherited from
        /// ServiceClient.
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

        #endregion ICmsObject
    }
}
