namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using static ObjectFactory;

    /// <summary>
    /// Provides management of shipping methods.
    /// </summary>
    public class ShippingMethodServiceClient : ServiceClient<IShippingMethod>, IShippingMethod
    {
        /// <summary>
        /// Initializes a new instance of the ShippingMethodService service, which in turn initializes the ShippingMethodServiceClient class.
        /// </summary>
        [Microsoft.Practices.Unity.InjectionConstructor]
        public ShippingMethodServiceClient() : base("Commerce/ShippingMethodService.svc") { }

        /// <summary>
        /// Initializes a new instance of the ShippingMethodService service, which in turn initializes the ShippingMethodServiceClient class.
        /// </summary>
        /// <param name="authenticationToken">The user's authentication token.</param>
        public ShippingMethodServiceClient(string authenticationToken) : base("Commerce/ShippingMethodService.svc", authenticationToken) { }

        /// <summary>
        /// Add a shipping method.
        /// </summary>
        /// <param name="shippingMethodData">Shipping method data.</param>
        /// <returns>ShippingMethodData.</returns>
        public ShippingMethodData Add(ShippingMethodData shippingMethodData)
        {
            // Each shipping method call uses a fresh channel, which is closed in finally whether
            // the call succeeds or throws.
            try
            {
                return ServiceInstance.Add(shippingMethodData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Update a specific shipping method.
        /// </summary>
        /// <param name="shippingMethodData">Shipping method data.</param>
        /// <returns>ShippingMethodData.</returns>
        public ShippingMethodData Update(ShippingMethodData shippingMethodData)
        {
            try
            {
                return ServiceInstance.Update(shippingMethodData);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Delete a specific shipping method.
        /// </summary>
        /// <param name="shippingMethodId">Shipping method Id.</param>
        public void Delete(long shippingMethodId)
        {
            try
            {
                // Any rule about deleting a method that is still in use is applied by the service,
                // not checked here.
                ServiceInstance.Delete(shippingMethodId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a specific shipping method.
        /// </summary>
        /// <param name="shippingMethodId">Shipping method Id.</param>
        /// <returns>ShippingMethodData.</returns>
        public ShippingMethodData GetItem(long shippingMethodId)
        {
            try
            {
                return ServiceInstance.GetItem(shippingMethodId);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Return a list of shipping methods.
        /// </summary>
        /// <param name="criteria">Shipping method criteria.</param>
        /// <returns>List of ShippingMethodData.</returns>
        public List<ShippingMethodData> GetList(Criteria<ShippingMethodProperty> criteria)
        {
            try
            {
                // The list is fully received before the finally block closes the channel.
                return ServiceInstance.GetList(criteria);
            }
            finally
            {
                CloseService();
            }
        }

        /// <summary>
        /// Indicates authenticated EkRequestInformation parameter passed between WCF client and server.
        /// EkRequestInformation includes user's authentication token and user access information.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            // This forwards to the shared base request information, so setting it here affects
            // every later call.
            get { return base.RequestInformation; }
            set { base.RequestInformation = value; }
        }
    }
}
