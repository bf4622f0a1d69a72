#region Using

using System;
using System.Collections;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Extensibility.Commerce;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Site;
using Jallavik.Cms.User;
using Microsoft.Practices.EnterpriseLibrary.Validation;

#endregion

namespace Jallavik.Cms.Commerce
{

    /// <summary>
    /// Provides operations for managing, orders, items in the orders , shipping in the orders etc.,
    /// for a registered customer.
    ///
    /// Relation to order and order manager object:
    /// CustomerManager - Provides functionality to retrieve the collection of orders of a specific
    /// customer (registered) .Has methods to place an order , retrieve any specific order etc.,
    /// Delegates to OrderManager object for Order specific operation. 
    /// Collection of OrderObject -  holds the list of orders retrieved from db for a given registered customer.
    /// OrderObject  - represents the order that the customer had placed. This means the customer needs to be 
    /// registered to place an order. 
    ///
    /// </summary>
    /// <remarks>Not Supported</remarks>
    public class Customer : CommerceBaseObject, ICustomer, ICustomerManager
    {
        /// <summary>
        /// Id of the system user used for privileged operations.
        /// </summary>
        private const long SystemUserId = EkConstants.InternalAdmin;

        #region Constructors
        #region Default Constructor

        /// <summary>
        /// Initializes a new instance of the Customer class.
        /// </summary>
        public Customer()
        {
        }

        #endregion

        #region Captured RequestInformation Constructor

        /// <summary>
        /// Initializes a new instance of the Customer class.
        /// </summary>
        /// <param name="requestInformation">Request information.</param>
        /// <remarks>Not intended to be called directly from a datapage or/and ASHX (handler).  Use ObjectFactory instead.</remarks>
        public Customer(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        #endregion

        protected CustomerDal CustomerDalInstance = null;
        internal CustomerDal CustomerDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (CustomerDalInstance == null)
                {
                    CustomerDalInstance = new CustomerDal(RequestInformation);
                }

                return CustomerDalInstance;
            }
        }

        protected Jallavik.Cms.Site.EkSite siteObj;
        internal Jallavik.Cms.Site.EkSite SiteObj
        {
            get
            {
                if (siteObj == null)
                {
                    siteObj = new Jallavik.Cms.Site.EkSite(RequestInformation);
                }
                return siteObj;
            }
        }

        protected Hashtable settingsData;
        internal Hashtable SettingsData
        {
            get
            {
                if (settingsData == null)
                {
                    settingsData = SiteObj.GetSiteVariables(RequestInformation.UserId, false);
                }
                return settingsData;
            }
        }

        internal int AuthenticationSetting
        {
            get { return EkFunctions.ReadIntegerValue(SettingsData["ADAuthentication"], 0); }
        }

        /// <summary>
        /// Extract action strategies for the customer.
        /// </summary>
        protected List<CustomerStrategy> StrategyList
        {
            get
            {
                return ObjectFactory.GetStrategyList<CustomerStrategy>("Customer");
            }
        }

        /// <summary>
        /// Add a user as a customer if they are not.
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        public CustomerData Add(CustomerData customerData)
        {
            return Add(customerData, null, null);
        }
        /// <summary>
        /// Add a user as a customer with a billing address
        /// </summary>
        /// <param name="customerData"></param>
        /// <param name="billingAddress"></param>
        /// <returns></returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress)
        {
            return Add(customerData, billingAddress, null);
        }

        /// <summary>
        /// Add a user as a customer with a billing and shipping address
        /// </summary>
        /// <param name="customerData"></param>
        /// <param name="billingAddress"></param>
        /// <param name="shippingAddress"></param>
        /// <returns></returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress)
        {
            return Add(customerData, billingAddress, shippingAddress, false);
        }
        /// <summary>
        /// Add a user as a customer with a billing and shipping address
        /// </summary>
        /// <param name="ISGuestCheckout"></param>
        /// <param name="customerData"></param>
        /// <param name="billingAddress"></param>
        /// <param name="shippingAddress"></param>
        /// <returns></returns>
        public CustomerData Add(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress, bool ISGuestCheckout)
        {
            EkUser userManager = new EkUser(RequestInformation);
            UserData userData = new UserData();
            long userId = 0;
            Address addressManager = new Address(RequestInformation);
            long userIdBeforeOrder = RequestInformation.UserId;

            ValidateAddress(customerData, billingAddress, shippingAddress);

            if (customerData.UserId > 0)
            {
                try
                {
                    // Need to get userdata object for older user to identify MemberShip and other information.
                    // For older user, GetUserDataById validates rights of login user to get edit rights to user.
                    // Only the login user's own account is read with system user rights.
                    if (customerData.UserId == userIdBeforeOrder)
                    {
                        RequestInformation.CallerId = SystemUserId;
                        RequestInformation.UserId = SystemUserId;
                    }
                    userData = userManager.GetUserDataById(customerData.UserId, false, false);
                    userId = userData.Id;

                    // The account of an existing user is kept as stored; only the customer record is added.
                    customerData.UserName = userData.Username;
                    customerData.EmailAddress = userData.Email;
                    customerData.Password = userData.Password;
                    customerData.FirstName = userData.FirstName;
                    customerData.LastName = userData.LastName;
                    customerData.DisplayName = userData.DisplayName;
                }
                finally
                {
                    RequestInformation.CallerId = userIdBeforeOrder;
                    RequestInformation.UserId = userIdBeforeOrder;
                }
            }
            else
            {
                Microsoft.VisualBasic.Collection userAttributes = new Microsoft.VisualBasic.Collection();
                userData.Username = customerData.UserName;
                userData.Email = customerData.EmailAddress;
                userData.Password = customerData.Password;
                userData.FirstName = customerData.FirstName;
                userData.LastName = customerData.LastName;
                userData.IsMemberShip = customerData.IsMembershipUser;
                userData.LanguageId = customerData.LanguageId;

                //Use first name and last name in case of displayname is null.
                if (string.IsNullOrEmpty(customerData.DisplayName))
                {
                    userData.DisplayName = customerData.FirstName + " " + customerData.LastName;
                }
                else
                {
                    userData.DisplayName = customerData.DisplayName;
                }

                //Add user
                userAttributes = userManager.ConvertUserdataToCol(userData);

                userAttributes.Add(true, "Customer");

                //In guest checkout password is supplied but needn't validate it as AdvComLib will generate a random string as a guest password.
                if (ISGuestCheckout) userAttributes.Add(true, "NotValidatePwd");

                if (userData.IsMemberShip == true)
                {
                    userManager.AddMemberShipUserV4(ref userAttributes);
                }
                else
                {
                    throw new CmsException("Existing CMS user only allowed to add as customer! New CMS user can not be allowed to add while adding customer.");
                }

                if (EkFunctions.DoesKeyExist(userAttributes, "UserID"))
                {
                    userId = EkFunctions.ReadDbLong(userAttributes["UserID"]);
                }
            }

            CustomerDal.CreateCustomer(userId);

            //Set customer information.
            customerData.Id = userId;

            if (billingAddress != null)
            {
                if (shippingAddress == null)
                {
                    addressManager.Add(billingAddress, customerData.Id);
                    customerData.BillingAddressId = billingAddress.Id;
                    customerData.ShippingAddressId = billingAddress.Id;
                }
                else
                {
                    addressManager.Add(billingAddress, customerData.Id);
                    customerData.BillingAddressId = billingAddress.Id;

                    addressManager.Add(shippingAddress, customerData.Id);
                    customerData.ShippingAddressId = shippingAddress.Id;
                }
            }

            try
            {
                RequestInformation.CallerId = SystemUserId;
                RequestInformation.UserId = SystemUserId;
                Update(customerData);
            }
            finally
            {
                RequestInformation.CallerId = userIdBeforeOrder;
                RequestInformation.UserId = userIdBeforeOrder;
            }


            OnAfterAdd(customerData);

            return customerData;
        }

        /// <summary>
        /// Change the user information for an existing customer.
        /// </summary>
        /// <param name="customerData"></param>
        /// <returns></returns>
        public CustomerData Update(CustomerData customerData)
        {
            if (customerData.Id == 0)
            {
                throw new Jallavik.Cms.Exceptions.UserNotFoundException("Customer does not exists");
            }
            //Will check whether the customer is associated with this account.
            //If not will throw an exception.
            ValidateCustomer(customerData.Id, customerData.BillingAddressId, customerData.ShippingAddressId);
            EkUser userManager = new EkUser(RequestInformation);
            UserData userData = userManager.GetUserDataById(customerData.Id, false, false);
            if (!ThirdPartyAuthenticationEnabled(userData.IsMemberShip))
            {
                userData.Username = customerData.UserName;
                userData.Email = customerData.EmailAddress;
                userData.Password = customerData.Password;
                userData.FirstName = customerData.FirstName;
                userData.LastName = customerData.LastName;
            }
            userData.LanguageId = customerData.LanguageId;

            //Use first name and last name in case of displayname is null.
            if (string.IsNullOrEmpty(customerData.DisplayName))
            {
                userData.DisplayName = customerData.FirstName + " " + customerData.LastName;
            }
            else
            {
                userData.DisplayName = customerData.DisplayName;
            }
            //Update user.
            userManager.UpdateUser(userData);
            CustomerDal.UpdateCustomer(customerData);

            OnAfterUpdate(customerData);
            return customerData;
        }

        /// <summary>
        /// Delete a customer.
        /// </summary>
        /// <param name="customerId"></param>
        public void Delete(long customerId)
        {
            CheckUserPermission(0);
            CustomerDal.DeleteCustomer(customerId);
            OnAfterDelete(customerId);
        }

        /// <summary>
        /// Change the billing address associated with the customer.
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        public void ChangeBillingAddress(long customerId, long addressId)
        {
            ValidateCustomer(customerId, addressId, 0);
            CustomerDal.ChangeBillingAddress(customerId, addressId);
        }

        /// <summary>
        /// Change the shipping address associated with the customer.
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        public void ChangeShippingAddress(long customerId, long addressId)
        {
            ValidateCustomer(customerId, 0, addressId);
            CustomerDal.ChangeShippingAddress(customerId, addressId);
        }

        /// <summary>
        /// Retrieves CustomerId from User table given a username.
        /// </summary>
        /// <param name="userName"></param>
        /// <returns></returns>
        public long GetIdFromUserName(string userName)
        {
            long id = 0;
            try
            {
                EkUser userManager = new EkUser(RequestInformation);
                id = userManager.GetIdFromUserName(userName);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
            return id;
        }

        /// <summary>
        /// Returns true if a username is available, False if it is taken.
        /// </summary>
        /// <param name="userName"></param>
        /// <returns></returns>
        public bool IsUserNameAvailable(string userName)
        {
            return (GetIdFromUserName(userName) == 0);
        }

        /// <summary>
        /// Returns true if a username is associated with a current user.
        /// </summary>
        /// <param name="userName"></param>
        /// <returns></returns>
        public bool IsUserNameExists(string userName)
        {
            return (GetIdFromUserName(userName) > 0);
        }

        /// <summary>
        /// Gets a CustomerData object associated with a CustomerId
        /// </summary>
        /// <param name="customerId">Id Of the customer to load.</param>
        /// <returns></returns>
        public CustomerData GetItem(long customerId)
        {
            var criteria = new Criteria<CustomerProperty>();
            criteria.AddFilter(CustomerProperty.Id, CriteriaFilterOperator.EqualTo, customerId);
            List<CustomerData> customerList = CustomerDal.GetCustomerList(criteria);
            if (customerList.Count > 0)
            {
                return customerList[0];
            }
            else if (customerId > 0)
            {
                CustomerDal.CreateCustomer(customerId);
                customerList = GetList(criteria);

                if (customerList.Count > 0)
                {
                    return customerList[0];
                }
                else
                {
                    return null;
                }

            }
            else
            {
                return null;
            }
        }

        /// <summary>
        /// Gets a list of customer information.
        /// </summary>
        /// <param name="criteria">CustomerCriteria for getting.</param>
        /// <returns></returns>
        public List<CustomerData> GetList(Criteria<CustomerProperty> criteria)
        {
            return CustomerDal.GetCustomerList(criteria);
        }

        /// <summary>
        /// Get the order total for the customer identified.
        /// </summary>
        /// <param name="customerId">This is the customer whose order total is desired.</param>
        /// <returns>this returns the order total for the customer.</returns>
        public long GetOrderTotal(long customerId)
        {
            return GetItem(customerId).TotalOrders;
        }

        /// <summary>
        /// Retrieve all the orders placed by a customer..
        /// </summary>
        /// <param name="customerId">Unique customer id to retrieve list of all orders placed by that customer.</param>
        /// <returns>List of order info. for the customer.</returns>
        public List<OrderData> GetOrderList(long customerId)
        {
            return ObjectFactory.GetOrderManager(RequestInformation).GetCustomerOrderList(customerId, new PagingInfo());
        }

        /// <summary>
        /// Place an order for a given customer. This is actually done by delegating the function to
        /// the OrderManager. Each customer has his own list of order based on the id they have.
        ///
        /// The billingId and customerId should be same as the ids in the BillingInfo class.
        /// </summary>
        /// <param name="basketId">The basketid that got created and the items are related to this id.</param>
        /// <param name="customerId">registered customer id.</param>
        /// <param name="billingId">this id is unique amongst all the billing address.</param>
        /// <param name="shippingId">id of the shipping address Info.</param>
        /// <param name="shippingMethod">method for shipping, like FedEx / Standard etc.,</param>
        /// <param name="orderPayment">Payment information details.</param>
        /// <param name="specialInstructions">any special instructions.</param>
        /// <param name="httpHost">http host info.</param>
        /// <returns>OrderData object</returns>
        public OrderData PlaceOrder(long basketId, long customerId, long billingId, long shippingId, int shippingMethod, Jallavik.Cms.Commerce.PaymentMethod orderPayment, string specialInstructions, string httpHost)
        {
            return ObjectFactory.GetOrderManager(RequestInformation).PlaceOrder(basketId, customerId, billingId, shippingId, shippingMethod, orderPayment, specialInstructions, httpHost);
        }

        #region Obsolete Functionality

        /// <summary>
        /// Change the billing address associated with the customer.
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        public void SetBillingAddress(long customerId, long addressId)
        {
            Log.WriteStartMethod();
            try
            {
                ChangeBillingAddress(customerId, addressId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Change the shipping address associated with the customer.
        /// </summary>
        /// <param name="customerId"></param>
        /// <param name="addressId"></param>
        public void SetShippingAddress(long customerId, long addressId)
        {
            Log.WriteStartMethod();
            try
            {
                ChangeShippingAddress(customerId, addressId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of customer information.
        /// </summary>
        /// <param name="criteria">CustomerCriteria for getting.</param>
        /// <returns></returns>
        public List<CustomerData> GetList(CustomerCriteria criteria)
        {
            Log.WriteStartMethod();
            try
            {
                Criteria<CustomerProperty> customerCriteria = criteria;
                return GetList(customerCriteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion
        #region Helper Methods

        /// <summary>
        /// Determines if AD Authentication Is enabled for given user type
        /// </summary>
        /// <param name="isMember">Is this a membership user?</param>
        /// <returns>true if AD Authentication is enabled for the specified user type as indicated by the siteconfiguration.config file.</returns>
        //This function defines whether the given user is LDAP User or Not
        private bool ThirdPartyAuthenticationEnabled(bool isMember)
        {
            EkEnumeration.UserTypes userType =
                isMember ? EkEnumeration.UserTypes.LdapMembership : EkEnumeration.UserTypes.LdapWindows;
            return (EkFunctions.ADAuthenticationEnabledForUserType(userType, AuthenticationSetting, RequestInformation.LDAPMembershipUser) ||
                EkFunctions.LDAPAuthenticationEnabledForUserType(userType, AuthenticationSetting, RequestInformation.LDAPMembershipUser));
        }

        #endregion
        #region Helper Methods
        #region Account Validation

        /// <summary>
        /// Ensures that the the billing and shipping addresses both belong to the selected Account.
        /// If the addresses do not exist for that account, this method throws an exception.
        /// </summary>
        private void ValidateCustomer(long customerId, long billingAddressId, long shippingAddressId)
        {
            CustomerDal.IsAddressAssociateToCustomer(customerId, billingAddressId, shippingAddressId);
        }

        private void ValidateAddress(CustomerData customerData, AddressData billingAddress, AddressData shippingAddress)
        {
            if (billingAddress == null && shippingAddress == null)
            {
                CustomerDal.IsAddressAssociateToCustomer(customerData.Id, customerData.BillingAddressId, customerData.ShippingAddressId);
            }
            else if (billingAddress != null && shippingAddress == null)
            {
                ValidateAddressData(billingAddress, billingAddress);
                CustomerDal.IsAddressAssociateToCustomer(customerData.Id, billingAddress.Id, billingAddress.Id);
            }
            else if (billingAddress != null && shippingAddress != null)
            {
                ValidateAddressData(billingAddress, shippingAddress);
                CustomerDal.IsAddressAssociateToCustomer(customerData.Id, billingAddress.Id, shippingAddress.Id);
            }
        }
        private void ValidateAddressData(AddressData billingAddress, AddressData shippingAddress)
        {
            ValidationResults billingAddressResult = billingAddress.Validate();
            ValidationResults shippingAddressResult = shippingAddress.Validate();

            if (!billingAddressResult.IsValid || !shippingAddressResult.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.Address_Invalid, billingAddressResult));
            }
        }
        #endregion
        #endregion
        #region Strategy Method Handling

        #region AfterAdd

        /// <summary>
        /// Calls the AfterAdd methods of customer strategies.
        /// </summary>
        /// <param name="customerData"></param>
        protected void OnAfterAdd(CustomerData customerData)
        {
            foreach (CustomerStrategy strategy in StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(customerData.Id, RequestInformation);
                strategy.OnAfterAdd(customerData, args);
            }
        }

        #endregion
        #region AfterUpdate

        /// <summary>
        /// Calls the AfterUpdate methods of customer strategies.
        /// </summary>
        /// <param name="customerData"></param>
        protected void OnAfterUpdate(CustomerData customerData)
        {
            foreach (CustomerStrategy strategy in StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(customerData.Id, RequestInformation);
                strategy.OnAfterUpdate(customerData, args);
            }
        }

        #endregion
        #region AfterDelete

        /// <summary>
        /// Calls the AfterDelete methods of customer strategies.
        /// </summary>
        /// <param name="customerId"></param>
        protected void OnAfterDelete(long customerId)
        {
            foreach (CustomerStrategy strategy in StrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(customerId, RequestInformation);
                strategy.OnAfterDelete(customerId, args);
            }
        }
        #endregion

        #endregion


    }
}
