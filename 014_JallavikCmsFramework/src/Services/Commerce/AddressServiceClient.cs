namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a address service client.
    /// </summary>
    public class AddressServiceClient : ServiceClient<IAddressManager>, IAddressManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref = "AddressServiceClient" /> class.
        /// </summary>
        [InjectionConstructor]
        public AddressServiceClient()
            : base("Commerce/AddressService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref = "AddressServiceClient" /> class.
        /// </summary>
        /// <param name = "authenticationToken">Authentication token issued by provider</param>
        public AddressServiceClient(string authenticationToken)
            : base("Commerce/AddressService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This function adds a new address.
        /// </summary>
        /// <param name="addressData">An AddressData object representing an address to add.</param>
        /// <returns>Returns AddressData object representing the newly added address.</returns>
        public AddressData Add(AddressData addressData)
        {
            // The call is wrapped so the connection is closed in finally whether the add succeeds
            // or throws.
            try
            {
                return this.ServiceInstance.Add(addressData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function adds a new address and assocites it to a customer
        /// </summary>
        /// <param name="addressData">An AddressData object representing an address to add.</param>
        /// <param name="customerId">ID of the customer this address will be associated with.</param>
        /// <returns>Returns an AddressData object representing a new address.</returns>
        public AddressData Add(AddressData addressData, long customerId)
        {
            // This overload links the new address to the customer in the same remote call, so no
            // separate association step is needed.
            try
            {
                return this.ServiceInstance.Add(addressData, customerId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an existing address.
        /// </summary>
        /// <param name="addressData">An AddressData object representing an address to update</param>
        /// <returns>Returns an updated AddressData object</returns>
        public AddressData Update(AddressData addressData)
        {
            try
            {
                return this.ServiceInstance.Update(addressData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an existing order billing and shipping addresses.
        /// </summary>
        /// <param name="addressData">An AddressData object representing an address to update</param>
        /// <param name="orderId">ID of the order to update addresses for</param>
        /// <param name="isShipping">Flag specifying whether address is a shipping</param>
        /// <param name="isBilling">Flag specifying whether address is a billing</param>
        /// <returns>Returns an updated AddressData object</returns>
        public AddressData UpdateOrderAddress(AddressData addressData, long orderId, bool isShipping, bool isBilling)
        {
            // Both flags are passed through unchanged; the service decides what to do when both
            // are true or both are false.
            try
            {
                return this.ServiceInstance.UpdateOrderAddress(addressData, orderId, isShipping, isBilling);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes an existing address.
        /// </summary>
        /// <param name="addressId">ID of the address to delete</param>
        public void Delete(long addressId)
        {
            try
            {
                this.ServiceInstance.Delete(addressId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an existing address.
        /// </summary>
        /// <param name="addressId">ID of the address to retrieve</param>
        /// <returns>Returns the selected address</returns>
        public AddressData GetItem(long addressId)
        {
            try
            {
                return this.ServiceInstance.GetItem(addressId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of addresses filtered by criteria.
        /// </summary>
        /// <param name="criteria">Criteria for filtering.</param>
        /// <returns>Returns list of selected addresses</returns>
        public List<AddressData> GetList(AddressCriteria criteria)
        {
            try
            {
                // The criteria object is sent as it is; this client adds no filtering of its own.
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so callers using
        /// ICmsObject and the base class share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
