namespace Jallavik.Cms.Framework.Services.Commerce
{
    using System.Collections.Generic;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using Microsoft.Practices.Unity;

    /// <summary>
    /// This class represents a product type service client.
    /// </summary>
    public class ProductTypeServiceClient : ServiceClient<IProductTypeManager>, IProductTypeManager, ICmsObject
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeServiceClient"/> class.
        /// </summary>
        [InjectionConstructor]
        public ProductTypeServiceClient()
            : base("Commerce/ProductTypeService.svc")
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ProductTypeServiceClient"/> class.
        /// </summary>
        /// <param name="authenticationToken">Authentication token issued by provider</param>
        public ProductTypeServiceClient(string authenticationToken)
            : base("Commerce/ProductTypeService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// This method adds a new product type.
        /// </summary>
        /// <param name="productType">Product type to add.</param>
        /// <returns>Returns the added product type.</returns>
        public ProductTypeData Add(ProductTypeData productType)
        {
            try
            {
                // The connection is closed in finally whether the add succeeds or throws.
                return this.ServiceInstance.Add(productType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function updates an existing product type
        /// </summary>
        /// <param name="productType">The ProductType object to update.</param>
        /// <returns>Returns an updated Product type object.</returns>
        public ProductTypeData Update(ProductTypeData productType)
        {
            try
            {
                return this.ServiceInstance.Update(productType);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function deletes an existing product type.
        /// </summary>
        /// <param name="productTypeId">ID of the product type to delete.</param>
        public void Delete(long productTypeId)
        {
            try
            {
                this.ServiceInstance.Delete(productTypeId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves an existing product type.
        /// </summary>
        /// <param name="productTypeId">Product type ID.</param>
        /// <param name="withAttributes">Select attributes for the product type.</param>
        /// <returns>Returns a product type for a given ID</returns>
        public ProductTypeData GetItem(long productTypeId, bool withAttributes = false)
        {
            try
            {
                // Attributes are left out unless the caller sets withAttributes; the default of
                // false is sent to the service explicitly.
                return this.ServiceInstance.GetItem(productTypeId, withAttributes);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of product types.
        /// </summary>
        /// <param name="folderId">Folder Id.</param>
        /// <returns>Returns a list of product types.</returns>
        public List<ProductTypeData> GetList(long folderId)
        {
            try
            {
                // Overloads are chosen by argument type: a long folder ID here, and a
                // ProductTypeCriteria in the method below.
                return this.ServiceInstance.GetList(folderId);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// This function retrieves a list of product types.
        /// </summary>
        /// <param name="criteria">Only retrieves types that match the given criteria.</param>
        /// <returns>A list of product types.</returns>
        public List<ProductTypeData> GetList(ProductTypeCriteria criteria)
        {
            try
            {
                return this.ServiceInstance.GetList(criteria);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Explicit implementation that forwards to the base class property, so ICmsObject callers
        /// and the base class share one value.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return base.RequestInformation;
            }

            set
            {
                base.RequestInformation = value;
            }
        }
    }
}
