using System.Collections.Generic;
using System.ServiceModel;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Both GetList overloads have their own Name because WCF needs a distinct operation name for
    /// each of them. GetItem's optional withAttributes parameter has a default value, and callers
    /// who use WCF should still pass it explicitly.
    /// </summary>
    [ServiceContract(SessionMode = SessionMode.Allowed)]
    [ServiceKnownType(typeof(ProductTypeData))]
    [ServiceKnownType(typeof(Criteria<ProductTypeProperty>))]
    [ServiceKnownType(typeof(ProductTypeCriteria))]
    [ServiceKnownType(typeof(List<long>))]
    [ServiceKnownType(typeof(List<string>))]
    public interface IProductTypeManager : ICmsObject
    {
        /// <summary>
        /// Inserts a new product type
        /// </summary>
        /// <param name="productTypeData"></param>
        /// <returns></returns>
        [OperationContract(Action = "Add")]
        ProductTypeData Add(ProductTypeData productTypeData);

        /// <summary>
        /// Updates a product type
        /// </summary>
        /// <param name="productTypeData"></param>
        /// <returns></returns>
        /// <remarks>
        /// Note that this does not update <see cref="ProductTypeData.Attributes"/>
        /// </remarks>
        [OperationContract(Action = "Update")]
        ProductTypeData Update(ProductTypeData productTypeData);

        /// <summary>
        /// Removes a product type
        /// </summary>
        /// <param name="productTypeId"></param>
        [OperationContract(Action = "Delete")]
        void Delete(long productTypeId);

        /// <summary>
        /// Gets a product type
        /// </summary>
        ///  <param name="productTypeId"></param>
        ///  <param name="withAttributes">true: populate the ProductTypeData Attribute property with attributes</param>
        /// <returns></returns>
        [OperationContract(Action = "GetItem")]
        ProductTypeData GetItem(long productTypeId, bool withAttributes = false);


        /// <summary>
        /// Gets the product types of a folder
        /// </summary>
        /// <param name="folderId"></param>
        /// <returns></returns>

        [OperationContract(Action = "GetFolderProductList", Name = "GetFolderProductList")]
        List<ProductTypeData> GetList(long folderId);

        /// <summary>
        /// Gets a filtered list of product types
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        /// <remarks>
        /// This method does not retrieve attribute details.
        /// This method is called by getCatalogList methods
        /// </remarks>
        [OperationContract(Action = "GetList", Name = "GetList")]
        List<ProductTypeData> GetList(ProductTypeCriteria criteria);
    } // End Public Interface
} // End Namespace
