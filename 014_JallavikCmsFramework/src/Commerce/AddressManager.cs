/*
 * Exposes address operations (add, update, order-address update, delete, single lookup and
 * criteria list) and passes each one to an IAddressManager service, but only while
 * IsCommerceEnabled is true. ObjectFactory builds that service on first use from
 * RequestInformation, and every later call on the same manager reuses it. When commerce is
 * disabled, the value-returning methods give back null and Delete returns without doing anything,
 * with no exception. Any exception from the service is logged through EkException.LogException and
 * then rethrown with throw;, so the caller still receives it with its original stack trace.
 */
namespace Jallavik.Cms.Framework.Commerce
{
    using static Jallavik.Cms.ObjectFactory;
    using Jallavik.Cms.Commerce;
    using System.Collections.Generic;

    using Criteria = Jallavik.Cms.Common.Criteria<Jallavik.Cms.Commerce.AddressProperty>;

    public class AddressManager : CmsApi<AddressManager>
    {
        /// <summary>
        /// Cached service. It stays null until AddressService is first read and is then kept for
        /// the life of this manager.
        /// </summary>
        private IAddressManager _addressService;

        public AddressManager() { }
        public AddressManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The factory runs only on the first read, using RequestInformation as it is at that
        /// moment. Later reads return the same object without calling ObjectFactory again.
        /// </summary>
        protected IAddressManager AddressService
        {
            get
            {
                if (_addressService == null)
                {
                    _addressService = ObjectFactory.GetAddressManager(RequestInformation);
                }
                return _addressService;
            }
        }

        public AddressData Add(AddressData addressData)
        {
            // This stays null when commerce is disabled, so null from Add means the service was
            // never called.
            AddressData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.Add(addressData);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Follows the same disabled-commerce and logging rules as the single-argument Add.
        /// customerId is handed to the service overload unchanged.
        /// </summary>
        public AddressData Add(AddressData addressData, long customerId)
        {
            AddressData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.Add(addressData, customerId);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public AddressData Update(AddressData addressData)
        {
            AddressData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.Update(addressData);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// isShipping and isBilling are forwarded exactly as given. No combination of the two flags
        /// is checked or rejected here.
        /// </summary>
        public AddressData UpdateOrderAddress(AddressData addressData, long orderId, bool isShipping, bool isBilling)
        {
            AddressData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.UpdateOrderAddress(addressData, orderId, isShipping, isBilling);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// With commerce disabled this returns normally without deleting anything, so a skipped
        /// delete looks the same to the caller as a completed one.
        /// </summary>
        public void Delete(long addressId)
        {
            try
            {
                if (IsCommerceEnabled)
                    AddressService.Delete(addressId);
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public AddressData GetItem(long addressId)
        {
            AddressData returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.GetItem(addressId);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<AddressData> GetList(AddressCriteria criteria)
        {
            // Returns null rather than an empty list when commerce is disabled, so callers must
            // check for null before iterating.
            List<AddressData> returnValue = null;
            try
            {
                if (IsCommerceEnabled)
                    returnValue = AddressService.GetList(criteria);
                return returnValue;
            }
            catch (System.Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
