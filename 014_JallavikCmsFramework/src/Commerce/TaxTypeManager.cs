using System.Collections.Generic;

using Jallavik.Cms.Common;
using Namespace = Jallavik.Cms;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// This implementation of methods for managing tax type eanbles you to programmatically add, modify, delete, view and list tax types.
    /// </summary>
    public class TaxTypeManager : Jallavik.Cms.Framework.CmsApi<Jallavik.Cms.Framework.Commerce.TaxTypeManager>
    {
        /// <summary>
        /// The field is set the first time TaxTypeService is read and kept after that.
        /// </summary>
        private Jallavik.Cms.Commerce.ITaxType _taxtypeservice = null;

        /// <summary>
        /// Default constructor.
        /// </summary>
        public TaxTypeManager() : base() { }

        /// <summary>
        /// Constructor that indicates the API usage mode.
        /// </summary>
        /// <param name="mode">The <see cref="Jallavik.Cms.Framework.ApiAccessMode"/> that indicates if items returned can be modified.</param>
        public TaxTypeManager(ApiAccessMode mode) : base(mode) { }

        /// <summary>
        /// The underlying <see cref="Jallavik.Cms.Commerce.ITaxType"/> instance used by this manager.
        /// </summary>
        private Jallavik.Cms.Commerce.ITaxType TaxTypeService
        {
            get
            {
                // This check has no lock, so threads that share one instance may each create a
                // service.
                if (_taxtypeservice == null)
                {
                    // The service acts under this manager's request information.
                    _taxtypeservice = ObjectFactory.GetTaxType(this.RequestInformation);
                }
                return _taxtypeservice;
            }
        }

        /// <summary>
        /// Calls the server method to add a tax type.
        /// <para>Jallavik.Cms.Commerce.ITaxType.Add() </para>
        /// </summary>
        /// <param name="taxTypeData">An instance of <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> object that defines the attributes of the new tax type.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> object that contains the new tax type.</returns>
        public Namespace.Commerce.TaxTypeData Add(Namespace.Commerce.TaxTypeData taxTypeData)
        {
            // Unlike the other managers, this class has no try/catch, so a failure reaches the
            // caller without being logged by EkException.LogException.
            return this.TaxTypeService.Add(taxTypeData);
        }

        /// <summary>
        /// Calls the server method to update a tax type.
        /// <para>Jallavik.Cms.Commerce.ITaxType.Update() </para>
        /// </summary>
        /// <param name="taxTypeData">An instance of <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> that identifies the tax type to update.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> object that contains the updated tax type.</returns>
        public Namespace.Commerce.TaxTypeData Update(Namespace.Commerce.TaxTypeData taxTypeData)
        {
            return this.TaxTypeService.Update(taxTypeData);
        }

        /// <summary>
        /// Calls the server method to delete a tax type.
        /// <para>Jallavik.Cms.Commerce.ITaxType.Delete() </para>
        /// </summary>
        /// <param name="id">The identifier of the tax type to delete.</param>
        public void Delete(long id)
        {
            // A failed delete is not logged here either; the exception from the service goes
            // straight to the caller.
            this.TaxTypeService.Delete(id);
        }

        /// <summary>
        /// Calls the server method to retrieve the specified tax type.
        /// <para>Jallavik.Cms.Commerce.ITaxType.GetItem() </para>
        /// </summary>
        /// <param name="id">The identifier of the tax type to retrieve.</param>
        /// <returns>A <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> object that contains the requested tax type.</returns>
        public Namespace.Commerce.TaxTypeData GetItem(long id)
        {
            // Whatever the service returns for an identifier it does not know is passed on
            // unchanged.
            return this.TaxTypeService.GetItem(id);
        }

        /// <summary>
        /// Calls the server method to retrieve a list of tax types that meet the specified criteria.
        /// <para>Jallavik.Cms.Commerce.ITaxType.GetList() </para>
        /// </summary>
        /// <param name="criteria">An instance of <see cref="Jallavik.Cms.Commerce.TaxTypeCriteria"/> object that defines the tax types to return.</param>
        /// <returns>A <see cref="System.Collections.Generic.List<T>"/> object that contains <see cref="Jallavik.Cms.Commerce.TaxTypeData"/> objects that meet the criteria.</returns>
        public List<Namespace.Commerce.TaxTypeData> GetList(Namespace.Commerce.TaxTypeCriteria criteria)
        {
            // The criteria are passed through without any change or check, and failures are not
            // logged.
            return this.TaxTypeService.GetList(criteria);
        }
    }
}
