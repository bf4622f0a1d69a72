using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;
using Jallavik.Cms.Commerce;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Each Add overload carries its own Action and Name because WCF needs a distinct operation
    /// name for every method of a contract, and overloads alone would clash. Renaming an Action or
    /// Name breaks existing clients that send the old value.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(CustomerData))]
    [ServiceKnownType(typeof(AddressData))]
    [ServiceKnownType(typeof(Criteria<CustomerProperty>))]
    [ServiceKnownType(typeof(CustomerCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface ICustomerManager : ICmsObject
    {
        /// <summary>
        /// Adds a new customer
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        [OperationContract(Action = "Add", Name = "Add")]
        CustomerData Add(CustomerData customerData);

        /// <summary>
        /// Adds a new customer with an (optional) billing address
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        [OperationContract(Action = "AddByBillingAddress", Name = "AddByBillingAddress")]
        CustomerData Add(CustomerData customerData, AddressData billingAddress);

        /// <summary>
        /// Adds a new customer with an (optional) billing address and shipping address
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        [OperationContract(Action = "AddByBillingAndShippingAddress", Name = "AddByBillingAndShippingAddress")]
        CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress);

        /// <summary>
        /// Adds a new customer with an (optional) billing address and shipping address and flag for guest checkout
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        [OperationContract(Action = "AddByBillingAndShippingAddressISGuestCheckout", Name = "AddByBillingAndShippingAddressISGuestCheckout")]
        CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress, bool ISGuestCheckout);

        /// <summary>
        /// Updates a customer
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        [OperationContract(Action = "Update")]
        CustomerData Update(CustomerData customerData);

        /// <summary>
        /// Removes a single customer
        /// </summary>
        /// <remarks>
        /// Addresses and baskets for this customer will also be removed
        /// </remarks>
        /// <param name="customerId"></param>
        /// <returns></returns>
        [OperationContract(Action = "Delete")]
        void Delete(long customerId);

        /// <summary>
        /// Returns a single customer
        /// </summary>
        /// <param name="customerId"></param>
        /// <returns></returns>
        [OperationContract(Action = "GetItem")]
        CustomerData GetItem(long customerId);

        /// <summary>
        /// Returns a filtered list of customers
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        [OperationContract(Action = "GetList")]
        List<CustomerData> GetList(CustomerCriteria criteria);

        /// <summary>
        /// Changes the customer's billing address
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        /// <returns></returns>
        [OperationContract(Action = "SetBillingAddress")]
        void SetBillingAddress(long customerId, long addressId);

        /// <summary>
        /// Changes the customer's shipping address
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        /// <returns></returns>
        [OperationContract(Action = "SetShippingAddress")]
        void SetShippingAddress(long customerId, long addressId);

        /// <summary>
        /// Checks whether user name is already used for any customer or not
        /// </summary>
        /// <param name="userName"></param>
        /// <returns>
        /// Returns true if username is exists in the customer
        /// </returns>
        [OperationContract(Action = "IsUserNameExists")]
        bool IsUserNameExists(string userName);
    } // End Public Interface ICustomerManager
} // End Namespace Jallavik.Cms.Commerce
