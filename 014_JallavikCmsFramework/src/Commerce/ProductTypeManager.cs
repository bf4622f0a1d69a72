using System;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Instrumentation;
using System.Data.SqlClient;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.Commerce
{
    /// <summary>
    /// API to get ProductType related info
    /// </summary>
    public class ProductTypeManager : CmsApi<ProductTypeManager>
    {
        #region Private Members

        IProductTypeManager _producttypeservice;

        #endregion

        #region Constructor

        /// <summary>
        /// Constructor
        /// </summary>
        public ProductTypeManager()
            : base()
        { }

        /// <summary>
        /// Creates an ProductTypeManager with a differnt mode aside for the ContentAPI.Current
        /// </summary>
        /// <param name="mode"></param>
        public ProductTypeManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// Gets a Interface of ProductTypeService.
        /// </summary>
        protected IProductTypeManager ProductTypeService
        {
            get
            {
                // The service is built lazily from RequestInformation on first access, so a
                // manager constructed but never called never creates one. There is no lock here,
                // so two threads sharing one manager could each build an instance.
                if (_producttypeservice == null)
                {
                    _producttypeservice = ObjectFactory.GetProductTypeManager(this.RequestInformation);
                }
                return _producttypeservice;
            }
        }
        
        #endregion

        #region Manager Methods

        /// <summary>
        /// Adds a ProductType.
        /// </summary>
        /// <param name="productTypeData">Product Type to add.</param>
        /// <returns>The added productType.</returns>
        public ProductTypeData Add(ProductTypeData productTypeData)
        {
            // Every method follows the same pattern: call the service, log any exception, then
            // rethrow with a bare throw so the caller sees the original exception and stack trace.
            try
            {
                return this.ProductTypeService.Add(productTypeData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace. Writing "throw ex" would reset it
                // to this line.
                throw;
            }
        }

        /// <summary>
        /// Updates a ProductType.
        /// </summary>
        /// <param name="productTypeData">Product Type to update.</param>
        /// <returns>The updated productType.</returns>
        public ProductTypeData Update(ProductTypeData productTypeData)
        {
            try
            {
                return ProductTypeService.Update(productTypeData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes a product type.
        /// </summary>
        /// <param name="productTypeId">Id of the Product Type to delete.</param>
        public void Delete(long productTypeId)
        {
            try
            {
                ProductTypeService.Delete(productTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a ProductType.
        /// </summary>
        /// <param name="productTypeId">Product Type Id.</param>
        /// <returns>The ProductType.</returns>
        public ProductTypeData GetItem(long productTypeId, bool withAttributes = false)
        {
            try
            {
                // The attributes are loaded only when the caller asks for them; by default
                // withAttributes is false.
                return this.ProductTypeService.GetItem(productTypeId, withAttributes);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of Product Types.
        /// </summary>
        /// <param name="folderId">Folder ID.</param>
        /// <returns>List of product types.</returns>
        public List<ProductTypeData> GetList(long folderId)
        {
            try
            {
                return this.ProductTypeService.GetList(folderId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Fetches a list of Product Types.
        /// </summary>
        /// <param name="criteria">Product Type Criteria</param>
        /// <returns>List of ProductTypes</returns>
        public List<ProductTypeData> GetList(ProductTypeCriteria criteria)
        {
            try
            {
                return this.ProductTypeService.GetList(criteria);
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
