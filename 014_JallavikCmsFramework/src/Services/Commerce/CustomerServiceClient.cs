namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a customer service client.
    /// </summary>
    public class CustomerServiceClient : ServiceClient<ICustomerManager>, ICustomerManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CustomerServiceClient" /> class.
        /// </summary>
        [InjectionConstructor]
        public CustomerServiceClient()
            : base("Commerce/CustomerService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="CustomerServiceClient" /> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public CustomerServiceClient(string authenticationToken) 
            : base("Commerce/CustomerService.svc", authenticationToken)
        {
        }

        /// <summary>This function adds a new customer.
        /// </summary>
        /// <param name="customerData">CustomerData object representing the new customer to add.</param>
        /// <returns>Returns an CustomerData object representing the added customer</returns>
        public CustomerData Add(CustomerData customerData)
        {
            try
            {
                // The overloads without addresses pass null for the missing billing and shipping
                // addresses, so all of them reach the same three-argument remote call.
                return this.ServiceInstance.Add(customerData, null, null);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function adds a customer.
        /// </summary>
        /// <param name="customerData">CustomerData object representing the customer to add.</param>
        /// <param name="billingAddress">Original billing address AddressData for the new opt in user</param>
        /// <returns>Returns an CustomerData object representing the added customer</returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress)
        {
            try
            {
                // Only the billing address is given here; the shipping address is sent as null.
                return this.ServiceInstance.Add(customerData, billingAddress, null);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function adds a customer.
        /// </summary>
        /// <param name="customerData">CustomerData object representing the new customer to add.</param>
        /// <param name="billingAddress">Original billing address AddressData for the new opt in user.</param>
        /// <param name="shippingAddress">Orginal shipping address AddressData for the new opt in user.</param>
        /// <returns>Returns an CustomerData object representing the added customer.</returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress)
        {
            try
            {
                // Both addresses are forwarded as they are, and either one can still be null if
                // the caller passes null.
                return this.ServiceInstance.Add(customerData, billingAddress, shippingAddress);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function adds a customer.
        /// </summary>
        /// <param name="customerData">CustomerData object representing the new customer to add.</param>
        /// <param name="billingAddress">Original billing address AddressData for the new opt in user.</param>
        /// <param name="shippingAddress">Orginal shipping address AddressData for the new opt in user.</param>
        /// <param name="ISGuestCheckout">Flag specifying whether to do a guest checkout.</param>
        /// <returns>Returns an CustomerData object representing the added customer.</returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress, bool ISGuestCheckout)
        {
            try
            {
                // This overload sends the guest checkout flag to a separate four-argument remote
                // call.
                return this.ServiceInstance.Add(customerData, billingAddress, shippingAddress, ISGuestCheckout);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates a customer's information.
        /// </summary>
        /// <param name="customerData">CustomerData object representing the users to update</param>
        /// <returns>Returns a CustomerData object representing the updated customer</returns>
        public CustomerData Update(CustomerData customerData)
        {
            try
            {
                return this.ServiceInstance.Update(customerData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        ///This function deletes a customer.
        /// </summary>
        /// <param name="customerId">ID of the customer to delete</param>
        public void Delete(long customerId)
        {
            try
            {
                this.ServiceInstance.Delete(customerId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function sets a billing address for a customer.
        /// </summary>
        /// <param name="customerId">ID of the customer to update billing address for</param>
        /// <param name="addressId">ID of the address to set as billing</param>
        public void SetBillingAddress(long customerId, long addressId)
        {
            try
            {
                // Both IDs are long, so swapping the customer ID and the address ID would still
                // compile; the order is customer first, then address.
                this.ServiceInstance.SetBillingAddress(customerId, addressId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This functions sets a shipping address for a customer.
        /// </summary>
        /// <param name="customerId">ID of the customer to set shipping for</param>
        /// <param name="addressId">ID of the address to set as shipping</param>
        public void SetShippingAddress(long customerId, long addressId)
        {
            try
            {
                this.ServiceInstance.SetShippingAddress(customerId, addressId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function checks to see if a user name exists in the database
        /// </summary>
        /// <param name="userName">User name to check</param>
        /// <returns>True if exists, false if not.</returns>
        public bool IsUserNameExists(string userName)
        {
            try
            {
                // This is a separate call from Add, so another request can create the same user
                // name between the check and the add.
                return this.ServiceInstance.IsUserNameExists(userName);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a customer.
        /// </summary>
        /// <param name="customerId">ID of the customer to retrieve</param>
        /// <returns>Returns a CustomerData object representing the retrieved customer</returns>
        public CustomerData GetItem(long customerId)
        {
            try
            {
                return this.ServiceInstance.GetItem(customerId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function selects customers.
        /// </summary>
        /// <param name="criteria">Only retrieve items satisfying the criteria</param>
        /// <returns>Returns list of customers</returns>
        public List<CustomerData> GetList(CustomerCriteria criteria)
        {
            try
            {
                // The criteria object is forwarded unchanged; this client does no filtering of its
                // own.
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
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
