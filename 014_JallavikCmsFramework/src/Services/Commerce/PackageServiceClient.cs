namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of packages.
    /// </summary>
    public class PackageServiceClient : ServiceClient<IPackage>, IPackage
    {
        /// <summary>
        /// Initializes a new instance of the PackageService service, which in turn initializes the PackageServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public PackageServiceClient() : base("Commerce/PackageService.svc") { }

        /// <summary>
        /// Initializes a new instance of the PackageService service, which in turn initializes the PackageServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public PackageServiceClient(string authenticationToken) : base("Commerce/PackageService.svc", authenticationToken) { }

        /// <summary>
        /// Add a package.
        /// </summary>
        /// <param name="packageData">Package object.</param>
        /// <returns>PackageData.</returns>
        public PackageData Add(PackageData packageData)
        {
            // Closing in finally means each package call pays for a new connection, in return for
            // never holding one open.
            try
            {
                return ServiceInstance.Add(packageData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a package.
        /// </summary>
        /// <param name="packageData">Package object.</param>
        /// <returns>PackageData.</returns>
        public PackageData Update(PackageData packageData)
        {
            try
            {
                return ServiceInstance.Update(packageData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a specific package.
        /// </summary>
        /// <param name="packageId">Package Id.</param>
        public void Delete(long packageId)
        {
            try
            {
                // A failed delete still closes the channel, and the exception passes on to the
                // caller.
                ServiceInstance.Delete(packageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific package.
        /// </summary>
        /// <param name="packageId">Package Id.</param>
        /// <returns>PackageData.</returns>
        public PackageData GetItem(long packageId)
        {
            try
            {
                return ServiceInstance.GetItem(packageId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of packages.
        /// </summary>
        /// <param name="criteria">Package Criteria.</param>
        /// <returns>List of PackageData.</returns>
        public List<PackageData> GetList(Criteria<PackageProperty> criteria)
        {
            try
            {
                // The criteria object is passed straight through, and the list is returned only
                // after the call completes.
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the base request information used when the channel is built.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
