using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a person who has placed at least one order
    /// </summary>
    public interface ICustomer : ICmsObject
    {
        /// <summary>
        /// Adds a new customer
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        CustomerData Add(CustomerData customerData);

        /// <summary>
        /// Adds a new customer with an (optional) billing address
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        CustomerData Add(CustomerData customerData, AddressData billingAddress);

        /// <summary>
        /// Adds a new customer with an (optional) billing address and shipping address
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress);

        /// <summary>
        /// Adds a new customer with an (optional) billing address and shipping address and flag for guest checkout
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress, bool ISGuestCheckout);

        /// <summary>
        /// Updates a customer
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        CustomerData Update(CustomerData customerData);

        /// <summary>
        /// Removes a single customer
        /// </summary>
        /// <remarks>
        /// Addresses and baskets for this customer will also be removed
        /// </remarks>
        /// <param name="customerId"></param>
        /// <returns></returns>
        void Delete(long customerId);

        /// <summary>
        /// Returns a single customer
        /// </summary>
        /// <param name="customerId"></param>
        /// <returns></returns>
        CustomerData GetItem(long customerId);

        /// <summary>
        /// Returns a filtered list of customers
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<CustomerData> GetList(Criteria<CustomerProperty> criteria);

        /// <summary>
        /// Gets the total value of all orders for a single customer
        /// </summary>
        /// <param name="customerId"></param>
        /// <returns></returns>
        long GetOrderTotal(long customerId);

        /// <summary>
        /// Gets a list of all orders for a customer
        /// </summary>
        /// <param name="customerId"></param>
        /// <returns></returns>
        List<OrderData> GetOrderList(long customerId);

        /// <summary>
        /// Changes the customer's billing address
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        /// <returns></returns>
        void ChangeBillingAddress(long customerId, long addressId);

        /// <summary>
        /// Changes the customer's shipping address
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        /// <returns></returns>
        void ChangeShippingAddress(long customerId, long addressId);

        /// <summary>
        /// Checks Whether UserName exists or not at the time of guest checkout and login
        /// </summary>
        /// <param name="userName"></param>
        /// <returns>
        /// If multiple customer exists with with same user name description in that case this method returns false
        /// </returns>
        bool IsUserNameAvailable(string userName);

        /// <summary>
        /// Gets userid corresponding to guest request.
        /// This method is used to compare username at the time of login for guest request
        /// </summary>
        /// <param name="userName"></param>
        /// <returns></returns>
        long GetIdFromUserName(string userName);

        /// <summary>
        /// Checks whether user name is already used for any customer or not
        /// </summary>
        /// <param name="userName"></param>
        /// <returns>
        /// Returns true if username is exists in the customer
        /// </returns>
        bool IsUserNameExists(string userName);
    } // End Public Interface ICustomer
} // End Namespace Jallavik.Cms.Commerce
