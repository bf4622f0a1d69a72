using System.Collections.Generic;
using System.Data;

using Jallavik.Cms.Common;

namespace Jallavik.Cms.Commerce
{
    /// <summary>
    /// Represents a template for commerce catalog entries
    /// </summary>
    /// <remarks>
    /// Catalog entry properties and fields can be defined at the product type level
    /// </remarks>
    public interface IProductType : ICmsObject
    {
        /// <summary>
        /// Inserts a new product type
        /// </summary>
        /// <param name="productType"></param>
        /// <returns></returns>
        ProductTypeData Add(ProductTypeData productType);

        /// <summary>
        /// Removes a product type
        /// </summary>
        /// <param name="id"></param>
        void Delete(long id);

        /// <summary>
        /// Updates a product type
        /// </summary>
        /// <param name="productType"></param>
        /// <returns></returns>
        /// <remarks>
        /// Note that this does not update <see cref="ProductTypeData.Attributes"/>
        /// </remarks>
        ProductTypeData Update(ProductTypeData productType);

        /// <summary>
        /// Updates existing product type or creates the product type if it does not exist.  Use this method to update and save product type definition and details.
        ///</summary>
        /// <param name="productType"></param>
        /// <returns></returns>
        ProductTypeData Save(ProductTypeData productType);

        /// <summary>
        /// Gets a product type
        /// </summary>
        /// <remarks>
        /// This method does not retrieve attribute details.
        /// </remarks>
        /// <param name="id"></param>
        /// <returns></returns>
        ProductTypeData GetItem(long id);

        /// <summary>
        /// Gets a product type, optionally including the ProductType attributes.
        /// </summary>
        /// <param name="id"></param>
        /// <param name="withAttributes">true: populate the ProductTypeData Attribute property with attributes</param>
        /// <returns></returns>
        ProductTypeData GetItem(long id, bool withAttributes);

        /// <summary>
        /// Gets a filtered list of product types
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        /// <remarks>
        /// This method does not retrieve attribute details.
        /// </remarks>
        List<ProductTypeData> GetList(Criteria<ProductTypeProperty> criteria);

        /// <summary>
        /// Get the product types associated with a folderId.
        /// </summary>
        /// <param name="folderId"></param>
        /// <remarks>
        /// This method does not retrieve attribute details.
        /// </remarks>
        List<ProductTypeData> GetFolderProductTypeList(long folderId);

        /// <summary>
        /// Gets an attribute
        /// </summary>
        /// <param name="attributeId"></param>
        /// <returns></returns>
        ProductTypeAttributeData GetAttribute(long attributeId);

        /// <summary>
        /// Gets the attributes of a product type
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <returns></returns>
        List<ProductTypeAttributeData> GetAttributeList(long productTypeId);

        /// <summary>
        /// Inserts a product type attribute
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <param name="attribute"></param>
        /// <returns></returns>
        ProductTypeAttributeData AddAttribute(long productTypeId, ProductTypeAttributeData attribute, IDbTransaction transaction);

        /// <summary>
        /// Gets a filtered list of product type attributes
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<ProductTypeAttributeData> GetAttributeList(Criteria<ProductTypeAttributeProperty> criteria);

        /// <summary>
        /// Updates a product type attribute
        /// </summary>
        /// <param name="attribute"></param>
        /// <returns></returns>
        ProductTypeAttributeData UpdateAttribute(ProductTypeAttributeData attribute, IDbTransaction transaction);

        /// <summary>
        /// Removes a product type attribute
        /// </summary>
        /// 
        /// <param name="attributeId"></param>
        void DeleteAttribute(long attributeId, IDbTransaction transaction);

        /// <summary>
        /// Removes a product type attribute
        /// </summary>
        /// 
        /// <param name="attributeId"></param>
        void DeleteAttribute(long attributeId, bool forceDelete, IDbTransaction transaction);

        /// <summary>
        /// Updates and batch deletes of the list of product type attibute thumbnails
        /// DefaultThumbnailId=0  : INSERT
        /// DefaultThumbnailId&gt;0  : UPDATE
        /// DefaultThumbnailId&lt;0  : DELETE   
        /// </summary>
        /// <param name="defaultThumbnails"></param>
        void UpdateThumbnails(long productTypeId, IEnumerable<ThumbnailDefaultData> defaultThumbnails);

        /// <summary>
        /// Updates and batch deletes of the list of product type attibute thumbnails
        /// DefaultThumbnailId=0  : INSERT
        /// DefaultThumbnailId&gt;0  : UPDATE
        /// DefaultThumbnailId&lt;0  : DELETE   
        /// </summary>
        /// <param name="defaultThumbnails"></param>
        void UpdateThumbnails(long productTypeId, IEnumerable<ThumbnailDefaultData> defaultThumbnails, IDbTransaction transaction);

        /// <summary>
        /// Updates the product type attibute's thumbnail
        /// </summary>
        /// <param name="thumbnail"></param>
        ThumbnailDefaultData UpdateThumbnailDefault(ThumbnailDefaultData thumbnail);

        /// <summary>
        /// Updates the product type attibute's thumbnail
        /// </summary>
        /// <param name="thumbnail"></param>
        ThumbnailDefaultData UpdateThumbnailDefault(ThumbnailDefaultData thumbnail, IDbTransaction transaction);

        /// <summary>
        /// Inserts a product type attibute's thumbnail
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <param name="thumbnail"></param>
        /// <returns></returns>
        ThumbnailDefaultData AddThumbnailDefault(long productTypeId, ThumbnailDefaultData thumbnail);

        /// <summary>
        /// Inserts a product type attibute's thumbnail
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <param name="thumbnail"></param>
        /// <returns></returns>
        ThumbnailDefaultData AddThumbnailDefault(long productTypeId, ThumbnailDefaultData thumbnail, IDbTransaction transaction);

        /// <summary>
        /// Deletes a product type attibute's thumbnail
        /// </summary>
        /// <param name="thumbnailDefaultId"></param>
        void DeleteThumbnailDefault(long thumbnailDefaultId);

        /// <summary>
        /// Deletes a product type attibute's thumbnail
        /// </summary>
        /// <param name="thumbnailDefaultId"></param>
        void DeleteThumbnailDefault(long thumbnailDefaultId, IDbTransaction transaction);

        /// <summary>
        /// Gets a specific  thumbnaildefault
        /// </summary>
        /// <param name="thumbnailDefaultId"></param>
        /// <returns></returns>
        ThumbnailDefaultData GetThumbnailDefault(long thumbnailDefaultId);

        /// <summary>
        /// Returns a list of the default thumbnail sizes for a specified product type.
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <returns></returns>
        List<ThumbnailDefaultData> GetThumbnailDefaultListForProductType(long productTypeId);

        /// <summary>
        /// Returns a filtered list of the default thumbnail sizes for a specified product type.
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        List<ThumbnailDefaultData> GetThumbnailDefaultList(Criteria<ThumbnailDefaultProperty> criteria);

        /// <summary>
        /// Deletes all the defaultthumbnail sizes for a specified product type and its associated attributes.
        /// </summary>
        /// <param name="productTypeId"></param>
        void DeleteThumbnailDefaultForProductType(long productTypeId);

        /// <summary>
        /// Deletes all the defaultthumbnail sizes for a specified product type and its associated attributes.
        /// </summary>
        /// <param name="productTypeId"></param>
        void DeleteThumbnailDefaultForProductType(long productTypeId, IDbTransaction transaction);

        /// <summary>
        /// Detect whether a given product type is used at least once on a catalog entry.
        /// </summary>
        /// <param name="productTypeId"></param>
        /// <returns></returns>
        bool IsProductTypeUsed(long productTypeId);
    }
} // End Namespace
