using System;
using System.Collections.Generic;

using Jallavik.Cms.Common;
using Namespace = Jallavik.Cms;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// This implementation of methods for managing tax classes eanbles you to programmatically add, modify, delete, view and list tax classes.
    /// </summary>
    public class TaxClassManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.TaxClassManager>
    {
        /// <summary>
        /// The field is set the first time TaxClassService is read and stays for the life of this
        /// manager.
        /// </summary>
        private Jallavik.Cms.Commerce.ITaxClass _taxclassservice = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public TaxClassManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public TaxClassManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The underlying <see cref="Jallavik.Cms.Commerce.ITaxClass"/> instance used by this manager.
        /// </summary>
        protected Jallavik.Cms.Commerce.ITaxClass TaxClassService
        {
            get
            {
                // There is no lock, so two threads reading the property together on one instance
                // could each create a service.
                if (_taxclassservice == null)
                {
                    // The service acts under this manager's request information.
                    _taxclassservice = ObjectFactory.GetTaxClass(this.RequestInformation);
                }
                return _taxclassservice;
            }
        }

        /// <summary>
        /// Calls the server method to add a tax class.
        /// <para>Jallavik.Cms.Commerce.ITaxClass.Add() </para>
        /// </summary>
        /// <param name="taxClassData">An instance of <see cref="Jallavik.Cms.Commerce.TaxClassData"/> object that defines the tax class to add.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxClassData"/> object that contains the tax class, including an ID.</returns>
        public Namespace.Commerce.TaxClassData Add(Namespace.Commerce.TaxClassData taxClassData)
        {
            try
            {
                // The returned object is expected to carry the new identifier, as the summary
                // above says; the input object is returned as given by the service.
                return this.TaxClassService.Add(taxClassData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to update a tax class.
        /// <para>Jallavik.Cms.Commerce.ITaxClass.Update() </para>
        /// </summary>
        /// <param name="taxClassData">An instance of <see cref="Jallavik.Cms.Commerce.TaxClassData"/> object that identifies the tax class to update.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxClassData"/> object that contains the updated tax class.</returns>
        public Namespace.Commerce.TaxClassData Update(Namespace.Commerce.TaxClassData taxClassData)
        {
            try
            {
                // Any failure from the service, such as a validation error or a missing tax class,
                // is logged and then rethrown.
                return this.TaxClassService.Update(taxClassData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to delete a tax class.
        /// <para>Jallavik.Cms.Commerce.ITaxClass.Delete() </para>
        /// </summary>
        /// <param name="id">An integer that identifies the tax class to delete.</param>
        public void Delete(long id)
        {
            try
            {
                // This wrapper does not check IsUsed before deleting; a caller who must not remove
                // a tax class that is in use has to call IsUsed first.
                this.TaxClassService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to indicate if a tax class is in use (assigned to a product).
        /// <para>Jallavik.Cms.Commerce.ITaxClass.IsUsed() </para>
        /// </summary>
        /// <param name="id">An integer that identifies the tax class.</param>
        /// <returns>True if the tax class is in use; False if not.</returns>
        public bool IsUsed(long id)
        {
            try
            {
                // This only reports whether the tax class is in use at the moment of the call, so
                // by the time a later Delete runs the answer may have changed.
                return this.TaxClassService.IsUsed(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve a tax class.
        /// <para>Jallavik.Cms.Commerce.ITaxClass.GetItem() </para>
        /// </summary>
        /// <param name="id">An integer that identifies the tax class to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxClassData"/> object that contains the requested tax class.</returns>
        public Namespace.Commerce.TaxClassData GetItem(long id)
        {
            try
            {
                // The result of the service is returned unchanged, including whatever the service
                // gives for an identifier it does not know.
                return this.TaxClassService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Calls the server method to retrieve list of tax classes that match the specified criteria.
        /// <para>Jallavik.Cms.Commerce.ITaxClass.GetList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.TaxClassCriteria"/> object that defines how to retrieve the tax classes.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.TaxClassData"/> objects that meet the criteria.</returns>
        public List<Namespace.Commerce.TaxClassData> GetList(Namespace.Commerce.TaxClassCriteria criteria)
        {
            try
            {
                // The criteria are passed straight through without any change or check.
                return this.TaxClassService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
