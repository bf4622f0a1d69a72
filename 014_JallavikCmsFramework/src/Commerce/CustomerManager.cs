using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get Customer related info
    /// </summary>
    public class CustomerManager : CmsApi<CustomerManager>
    {
        #region Private Members

        ICustomerManager _customerservice;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public CustomerManager()
            : base()
        { }

        /// <summary>
        /// Creates an CustomerManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public CustomerManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of CustomerService.
        /// </summary>
        protected ICustomerManager CustomerService
        {
            get
            {
                if (_customerservice == null)
                {
                    _customerservice = ObjectFactory.GetCustomerManager(this.RequestInformation);
                }
                return _customerservice;
            }
        }
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a customer.
        /// </summary>
        /// <param name="customerData">Data of the customer to be added</param>
        /// <returns>The added customer</returns>
        public CustomerData Add(CustomerData customerData)
        {
            CustomerData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    // The one-argument Add passes null for both the billing and shipping
                    // addresses.
                    responseData = CustomerService.Add(customerData, null, null);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Adds a customer with a billing address only; the shipping address is passed as null.
        /// </summary>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress)
        {
            CustomerData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CustomerService.Add(customerData, billingAddress, null);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress)
        {
            CustomerData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CustomerService.Add(customerData, billingAddress, shippingAddress);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// This is the only Add overload that passes the guest-checkout flag. The shorter overloads
        /// call the three-address service method instead.
        /// </summary>
        public CustomerData Add(CustomerData customerData,AddressData billingAddress, AddressData shippingAddress, bool ISGuestCheckout)
        {
            CustomerData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CustomerService.Add(customerData, billingAddress, shippingAddress, ISGuestCheckout);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Updates a customer.
        /// </summary>
        /// <param name="customerData">Data of the customer to be updated</param>
        /// <returns>The updated customer</returns>
        public CustomerData Update(CustomerData customerData)
        {
            CustomerData responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CustomerService.Update(customerData);
                }
                return responseData; 
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a customer
        /// </summary>
        /// <param name="customerId">Id of the customer</param>
        public void Delete(long customerId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CustomerService.Delete(customerId);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Set a billing address as the default billing address of a customer
        /// </summary>
        /// <param name="customerId">Id of the customer</param>
        /// <param name="addressId">Id of the billing address</param>
        public void SetBillingAddress(long customerId, long addressId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CustomerService.SetBillingAddress(customerId, addressId);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Set a shipping address as the default shipping address of customer
        /// </summary>
        /// <param name="customerId">Id of the customer</param>
        /// <param name="addressId">Id od the shipping address</param>
        public void SetShippingAddress(long customerId, long addressId)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    CustomerService.SetShippingAddress(customerId, addressId);
                }
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Returns true when commerce is disabled, so any caller treating true as "name taken" will
        /// reject every user name while commerce is off.
        /// </summary>
        public bool IsUserNameExists(string userName)
        {
            try
            {
                if (IsCommerceEnabled)
                {
                    return CustomerService.IsUserNameExists(userName);
                }
                // This is the opposite of the false defaults used elsewhere: a disabled store
                // reports that the name exists.
                return true;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        /// <summary>
        /// Fetches Details of a Customer.
        /// </summary>
        /// <param name="customerId">Id of the Customer</param>
        /// <returns>Customer Object with Customer Details</returns>
        public CustomerData GetItem(long customerId)
        {
            CustomerData responseData = null;
            try
            {
                // With commerce disabled this returns null, even for a valid customer id.
                if(IsCommerceEnabled)
                {
                    responseData = CustomerService.GetItem(customerId);
                }
                return responseData;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
        
        /// <summary>
        /// Fetches a List of Customers
        /// </summary>
        /// <param name="criteria">Customer Criteria</param>
        /// <returns>List of Customers</returns>
        public List<CustomerData> GetList(CustomerCriteria criteria)
        {
            List<CustomerData> responseData = null;
            try
            {
                if (IsCommerceEnabled)
                {
                    responseData = CustomerService.GetList(criteria);
                }
                return responseData; 
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        #endregion
    }
}
