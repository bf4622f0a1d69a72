using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Namespace = Jallavik.Cms;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// This implementation of methods for managing shipping methods eanbles you to programmatically add, modify, delete, view and list shipping methods.
    /// </summary>
    public class ShippingMethodManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.ShippingMethodManager>
    {
        /// <summary>
        /// The field is set by the first read of ShippingMethodService and is shared by every call
        /// made on this instance.
        /// </summary>
        private Jallavik.Cms.Commerce.IShippingMethod _shippingMethodService = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public ShippingMethodManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public ShippingMethodManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The <see cref="Jallavik.Cms.Commerce.IShippingMethod"/> object used by this manager.
        /// </summary>
        protected Jallavik.Cms.Commerce.IShippingMethod ShippingMethodService
        {
            get
            {
                // The check is not locked, so threads that share one instance might each create a
                // service at the same time.
                if (_shippingMethodService == null)
                {
                    // The service works under this manager's request information.
                    _shippingMethodService = ObjectFactory.GetShippingMethod(this.RequestInformation);
                }
                return _shippingMethodService;
            }
        }

        /// <summary>
        ///  Calls the server method to add the specified shipping method.
        /// <para>Jallavik.Cms.Commerce.IShippingMethod.Add() </para>
        /// </summary>
        /// <param name="shippingMethodData">An instance of <see cref="Jallavik.Cms.Commerce.ShippingMethodData"/> object that contains the shipping method to create.</param>
        /// <returns>The shipping method object.</returns>
        public Namespace.Commerce.ShippingMethodData Add(Namespace.Commerce.ShippingMethodData shippingMethodData)
        {
            try
            {
                // Unlike PackageManager, there is no check here that commerce is enabled; the call
                // always goes to the service.
                return this.ShippingMethodService.Add(shippingMethodData);
            }
            catch (Exception ex)
            {
                // The failure is logged and then rethrown with a bare throw, which keeps the
                // original stack trace.
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        ///  Calls the server method to update the specified shipping method.
        /// <para>Jallavik.Cms.Commerce.IShippingMethod.Update() </para>
        /// </summary>
        /// <param name="shippingMethodData">An instance of <see cref="Jallavik.Cms.Commerce.ShippingMethodData"/> object that identifies the shipping method to modify.</param>
        /// <returns>The updated shipping method object.</returns>
        public Namespace.Commerce.ShippingMethodData Update(Namespace.Commerce.ShippingMethodData shippingMethodData)
        {
            try
            {
                return this.ShippingMethodService.Update(shippingMethodData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete the specified shipping method.
        /// <para>Jallavik.Cms.Commerce.IShippingMethod.Delete() </para>
        /// </summary>
        /// <param name="shippingMethodId">An integer that identifies the shipping method to delete.</param>
        public void Delete(long shippingMethodId)
        {
            try
            {
                // Whether an identifier that does not exist is an error is decided by the service;
                // this wrapper only logs and rethrows.
                this.ShippingMethodService.Delete(shippingMethodId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        ///  Calls the server method to retrieve a specified shipping method.
        /// <para>Jallavik.Cms.Commerce.IShippingMethod.GetItem() </para>
        /// </summary>
        /// <param name="shippingMethodId">An integer that identifies the shipping method to retrieve.</param>
        /// <returns>An <see cref="Jallavik.Cms.Commerce.ShippingMethodData"/> object that contains the requested shipping method.</returns>
        public Namespace.Commerce.ShippingMethodData GetItem(long shippingMethodId)
        {
            try
            {
                // Whatever the service returns for an identifier it does not know, null or
                // otherwise, is passed on to the caller unchanged.
                return this.ShippingMethodService.GetItem(shippingMethodId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a list of shipping methods that meet the specified criteria.
        /// <para>Jallavik.Cms.Commerce.IShippingMethod.GetList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.ShippingMethodCriteria"/> object.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.ShippingMethodData"/> objects.</returns>
        public List<Namespace.Commerce.ShippingMethodData> GetList(Namespace.Commerce.ShippingMethodCriteria criteria)
        {
            try
            {
                // The criteria are passed straight through; nothing in this wrapper checks them
                // for null or for a page size.
                return this.ShippingMethodService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
