using System;
using System.Collections.Generic;
using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// The addresses of customers and orders (IAddress, IAddressManager), kept through the
    /// customer data layer's address procedures and address list view.
    /// </summary>
    public class Address : CommerceBaseObject, IAddress, IAddressManager
    {
        private CustomerDal _customerDalInstance = null;

        #region Constructors

        public Address()
        {
        }

        /// <remarks>Not intended to be called directly from a datapage or/and ASHX (handler).  Use ObjectFactory instead.</remarks>
        public Address(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        internal CustomerDal CustomerDal
        {
            get
            {
                if (RequestInformation == null)
                {
                    throw new InvalidOperationException(Errors.Common_RequestInfoNull);
                }

                if (_customerDalInstance == null)
                {
                    _customerDalInstance = new CustomerDal(RequestInformation);
                }

                return _customerDalInstance;
            }
        }

        /// <summary>
        /// Adds an address that belongs to no customer.
        /// </summary>
        public AddressData Add(AddressData addressData)
        {
            return Add(addressData, 0);
        }

        /// <summary>
        /// Adds the address for the customer; the new id is set on the address given back.
        /// </summary>
        public AddressData Add(AddressData addressData, long customerId)
        {
            Validate(addressData);
            CustomerDal.SaveAddress(addressData, customerId);
            return addressData;
        }

        public AddressData Update(AddressData addressData)
        {
            Validate(addressData);
            CustomerDal.SaveAddress(addressData);
            return addressData;
        }

        /// <summary>
        /// Stores the address as the order's shipping and/or billing address.
        /// </summary>
        public AddressData UpdateOrderAddress(AddressData addressData, long orderId, bool isShipping, bool isBilling)
        {
            Validate(addressData);
            CustomerDal.UpdateOrderAddress(addressData, orderId, isShipping, isBilling, null);
            return addressData;
        }

        public void Delete(long addressId)
        {
            CustomerDal.DeleteAddress(addressId);
        }

        /// <summary>
        /// The address with the id, or null when there is none.
        /// </summary>
        public AddressData GetItem(long addressId)
        {
            var criteria = new Criteria<AddressProperty>();
            criteria.AddFilter(AddressProperty.Id, CriteriaFilterOperator.EqualTo, addressId);
            List<AddressData> addressList = GetList(criteria);
            return addressList.Count > 0 ? addressList[0] : null;
        }

        /// <summary>
        /// One page of the customer's addresses.
        /// </summary>
        public List<AddressData> GetList(long customerId, PagingInfo pagingInfo)
        {
            var criteria = new Criteria<AddressProperty>();
            criteria.AddFilter(AddressProperty.CustomerId, CriteriaFilterOperator.EqualTo, customerId);
            if (pagingInfo != null)
            {
                criteria.PagingInfo = pagingInfo;
            }
            return GetList(criteria);
        }

        public List<AddressData> GetList(Criteria<AddressProperty> criteria)
        {
            return CustomerDal.GetAddressList(criteria);
        }

        public List<AddressData> GetList(AddressCriteria criteria)
        {
            return GetList((Criteria<AddressProperty>)criteria);
        }

        /// <summary>
        /// Refuses an address whose validation rules fail, as the customer object does.
        /// </summary>
        private void Validate(AddressData addressData)
        {
            ValidationResults result = addressData.Validate();
            if (!result.IsValid)
            {
                EkException.ThrowException(new CmsException(Errors.Address_Invalid, result));
            }
        }
    }
}
