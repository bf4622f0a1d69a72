/*
 * Manages product types through ProductTypeDal: adding, updating, saving and deleting them, along
 * with the default thumbnails and attributes that belong to each type. Add and Update check
 * permission and validate the title. They then write the type, its thumbnails and its attributes
 * in one transaction, and roll back and rethrow on any failure. The thumbnail and attribute sync
 * methods update rows that have an Id and insert rows without one. They then pass the full list of
 * kept ids to the DAL's remove call for that type. Add, Update, Delete and each single thumbnail
 * or attribute write call CheckUserPermission with no user id, so they require a commerce admin.
 */
#region

using Jallavik.Cms.Commerce.Data;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;
using System;
using System.Collections.Generic;
using System.Data;

#endregion

namespace Jallavik.Cms.Commerce
{
    public class ProductType: CommerceBaseObject, IProductType, IProductTypeManager
    {
        #region Constructors

        public ProductType()
            : base()
        {
        }

        public ProductType(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Built on first use from the current context and cached. It throws if RequestInformation
        /// is null, and a replacement DAL can be injected through the setter.
        /// </summary>
        protected ProductTypeDal ProductTypeDal
        {
            get {
                if (null == RequestInformation)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (null == _productTypeDalInstance)
                {
                    _productTypeDalInstance = new ProductTypeDal(RequestInformation);
                }
                return _productTypeDalInstance;
            }
            set { _productTypeDalInstance = value; }
        }
        /// <summary>
        /// Hides the base class Content and keeps its own cached instance in _content. Unlike the
        /// base property, it throws when RequestInformation is null and can be replaced through the
        /// setter.
        /// </summary>
        protected Jallavik.Cms.Content.EkContent Content
        {
            get {
                if (null == RequestInformation)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be fully used.");
                }
                if (null == _content)
                {
                    _content = new Jallavik.Cms.Content.EkContent(RequestInformation);
                }
                return _content;
            }
            set { _content = value; }
        }
        #endregion

        #region Fields

        protected ProductTypeDal _productTypeDalInstance;
        EkContent _content;
        #endregion

        #region Public methods

        /// <summary>
        /// Determines if given product type ID is currently being used
        /// in any products.
        /// </summary>
        /// <param name="productTypeId">ID of the product type.</param>
        /// <returns>True if currently in use, false otherwise.</returns>
        public bool IsProductTypeUsed(long productTypeId)
        {
            bool returnValue = false;
            try
            {
                // DAL failures are logged here and rethrown unchanged, so Delete sees the original
                // exception.
                returnValue = ProductTypeDal.IsProductTypeUsed(productTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
            return returnValue;
        }

        public ProductTypeData Add(ProductTypeData productType)
        {
            // No user id is passed, so only a commerce admin gets past this check. Validate then
            // rejects titles with angle brackets before any transaction opens.
            CheckUserPermission ();
            Validate(productType);

            using (CmsTransactionManager manager = ProductTypeDal.BeginTransaction ())
            {
                try
                {
                    // productType is replaced by the object the DAL returns, so the Id, thumbnails
                    // and attributes used next come from that returned object.
                    productType = ProductTypeDal.AddProductType(productType, manager.Transaction);
                    UpdateThumbnails(productType.Id, productType.DefaultThumbnails, manager.Transaction);
                    UpdateAttributes(productType.Id, productType.Attributes, manager.Transaction);
                    // Commit happens only after both child syncs succeed. Any exception from the
                    // insert or from either sync rolls all three back, is logged and is rethrown.
                    manager.Commit();
                }
                catch (Exception ex)
                {
                    manager.Rollback ();
                    EkException.LogException(ex);
                    throw ;
                }
            }
            return productType;
        }

        public void Delete(long id)
        {
            CheckUserPermission();
            // A type still used by any product is not deleted, and the refusal text comes from the
            // localized message resources.
            if (IsProductTypeUsed(id) == false)
            {
                // Removal goes through the content layer's XML configuration delete, keyed by the
                // product type id.
                Content.DeleteXmlConfiguration(id);
            }
            else
            {
                EkMessageHelper KelpRef = new EkMessageHelper(RequestInformation);
                throw new Exception(KelpRef.GetMessage("lbl cannot del product type"));
            }
        }

        public ProductTypeData Update(ProductTypeData productType)
        {
            CheckUserPermission ();
            Validate(productType);
            using (CmsTransactionManager manager = ProductTypeDal.BeginTransaction ())
            {
                try
                {
                    // Works like Add: the type row, its thumbnails and its attributes change
                    // together in one transaction. Entries in the lists without an Id are inserted
                    // rather than updated.
                    productType = ProductTypeDal.UpdateProductType(productType, manager.Transaction);
                    UpdateThumbnails(productType.Id, productType.DefaultThumbnails, manager.Transaction);
                    UpdateAttributes(productType.Id, productType.Attributes, manager.Transaction);
                    manager.Commit();
                }
                catch (Exception ex)
                {
                    manager.Rollback();
                    EkException.LogException(ex);
                    throw ;
                }
            }
            return productType;
        }

        public ProductTypeData Save(ProductTypeData productType)
        {
            // Any Id above zero is treated as existing, so both 0 and a negative Id go to Add.
            if (productType.Id > 0)
            {
                return Update(productType);
            }
            else
            {
                return Add(productType);
            }
        }

        public ProductTypeData GetItem(long id)
        {
            return GetItem(id, false);
        }

        public ProductTypeData GetItem(long id, bool withAttributes)
        {
            ProductTypeData result;
            // An id of 0 or less throws without querying. A positive id returns whatever the DAL
            // gives back for it.
            if (id > 0)
            {
                result = ProductTypeDal.GetProductType(id, withAttributes);
            }
            else
            {
                throw new Exception("No product type found");
            }
            return result;
        }

        public List<ProductTypeData> GetList(Criteria<ProductTypeProperty> criteria)
        {
            return ProductTypeDal.GetProductTypeList(criteria);
        }

        public List<ProductTypeData> GetFolderProductTypeList(long folderId)
        {
            return ProductTypeDal.GetProductTypeListForFolder(folderId);
        }

        public List<ProductTypeData> GetList(ProductTypeCriteria criteria)
        {
            // The end entry is logged in finally, so it is written even when the query throws.
            Log.WriteStartMethod();

            try
            {
                // Assigning to the base criteria type makes the next call bind to the
                // Criteria<ProductTypeProperty> overload instead of this one, which would call
                // itself again.
                Criteria<ProductTypeProperty> baseCriteria = criteria;
                return GetList(baseCriteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public List<ProductTypeData> GetList(long folderId)
        {
            Log.WriteStartMethod();

            try
            {
                return GetFolderProductTypeList(folderId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        #endregion

        #region IProductTypeManager

        #region Thumbnails

        public void UpdateThumbnails(long productTypeId, IEnumerable<ThumbnailDefaultData> defaultThumbnails)
        {
            // Wraps the sync in its own transaction for callers that have none. A failure rolls
            // back every insert, update and removal made by the sync.
            using (CmsTransactionManager manager = ProductTypeDal.BeginTransaction())
            {
                try
                {
                    UpdateThumbnails(productTypeId, defaultThumbnails, manager.Transaction);
                    manager.Commit();
                }
                catch (Exception ex)
                {
                    manager.Rollback();
                    EkException.LogException(ex);
                    throw ;
                }
            }
        }

        public void UpdateThumbnails(long productTypeId, IEnumerable<ThumbnailDefaultData> defaultThumbnails, IDbTransaction transaction)
        {
            // Ids are collected after each add, because new thumbnails get their generated Id
            // written back into the caller's object. Kept ids 5 and 9 plus one new row given 12
            // yield [5, 9, 12].
            List<long> thumbnailIds = new List<long>();

            foreach (ThumbnailDefaultData thumbnail in defaultThumbnails)
            {
                if (thumbnail.Id > 0)
                {
                    // Each update or add runs CheckUserPermission, so a non-admin fails on the
                    // first thumbnail.
                    UpdateThumbnailDefault(thumbnail, transaction);
                }
                else
                {
                    thumbnail.Id = AddThumbnailDefault(productTypeId, thumbnail, transaction).Id;
                }
                thumbnailIds.Add(thumbnail.Id);
            }

            // Runs last, so newly inserted ids are already in the list. It is still called when
            // the enumeration is empty, with an empty id list.
            ProductTypeDal.RemoveThumbnailDefaults(productTypeId, thumbnailIds, transaction);
        }

        public Jallavik.Cms.ThumbnailDefaultData GetThumbnailDefault(long thumbnailDefaultId)
        {

            // The sort direction has no effect with a single-id filter. A result comes back only
            // when exactly one row matches, and null otherwise, including when nothing matches.
            Criteria<ThumbnailDefaultProperty> criteria = new Criteria<ThumbnailDefaultProperty>(ThumbnailDefaultProperty.Id,
                                                                                                      Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending);
            criteria.Filters.Add(new CriteriaFilter<ThumbnailDefaultProperty>(ThumbnailDefaultProperty.Id, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, thumbnailDefaultId));
            List<ThumbnailDefaultData> results = this.GetThumbnailDefaultList(criteria);

            if (1 == results.Count)
                return results[0];

            return null;
        }

        public List<ThumbnailDefaultData> GetThumbnailDefaultListForProductType(long productTypeId)
        {
            // Sorted by DisplayOrder ascending, so thumbnails come back in the order they are
            // shown.
            Criteria<ThumbnailDefaultProperty> criteria = new Criteria<ThumbnailDefaultProperty>(ThumbnailDefaultProperty.DisplayOrder, Common.EkEnumeration.OrderByDirection.Ascending);
            criteria.Filters.Add(new CriteriaFilter<ThumbnailDefaultProperty>(ThumbnailDefaultProperty.ProductTypeId, Common.CriteriaFilterOperator.EqualTo, productTypeId));
            return this.GetThumbnailDefaultList(criteria);
        }

        public List<ThumbnailDefaultData> GetThumbnailDefaultList(Criteria<ThumbnailDefaultProperty> criteria)
        {
            return ProductTypeDal.GetThumbnailDefaultList(criteria);
        }

        public ThumbnailDefaultData UpdateThumbnailDefault(ThumbnailDefaultData thumbnail)
        {
            // Passes a null transaction; the permission check still runs in the overload.
            return UpdateThumbnailDefault(thumbnail, null);
        }

        public ThumbnailDefaultData UpdateThumbnailDefault(ThumbnailDefaultData thumbnail, IDbTransaction transaction)
        {
            CheckUserPermission();
            ProductTypeDal.UpdateThumbnailDefault(thumbnail, transaction);
            return thumbnail;
        }

        public ThumbnailDefaultData AddThumbnailDefault(long productTypeId, ThumbnailDefaultData thumbnail)
        {
            return AddThumbnailDefault(productTypeId, thumbnail, null);
        }

        public ThumbnailDefaultData AddThumbnailDefault(long productTypeId, ThumbnailDefaultData thumbnail, IDbTransaction transaction)
        {
            CheckUserPermission();
            // The DAL's new id is written into the caller's object and that same instance is
            // returned. UpdateThumbnails reads the id back from it.
            thumbnail.Id = ProductTypeDal.AddThumbnailDefault(productTypeId, thumbnail, transaction);
            return thumbnail;
        }

        public void DeleteThumbnailDefault(long thumbnailDefaultId)
        {
            DeleteThumbnailDefault(thumbnailDefaultId, null);
        }

        public void DeleteThumbnailDefault(long thumbnailDefaultId, IDbTransaction transaction)
        {
            CheckUserPermission();
            ProductTypeDal.DeleteThumbnailDefault(thumbnailDefaultId, transaction);
        }

        public void DeleteThumbnailDefaultForProductType(long productTypeId)
        {
            DeleteThumbnailDefaultForProductType(productTypeId, null);
        }

        public void DeleteThumbnailDefaultForProductType(long productTypeId, IDbTransaction transaction)
        {
            CheckUserPermission();
            ProductTypeDal.DeleteThumbnailDefaultForProductType(productTypeId, transaction);
        }

        #endregion Thumbnails

        #region Attributes

        public ProductTypeAttributeData GetAttribute(long attributeId)
        {
            try
            {
                // Same single-match rule as GetThumbnailDefault: null unless exactly one attribute
                // has this id. Errors are logged and rethrown.
                Criteria<ProductTypeAttributeProperty> criteria = new Criteria<ProductTypeAttributeProperty>(ProductTypeAttributeProperty.Id,
                                                                                                          Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending);
                criteria.Filters.Add(new CriteriaFilter<ProductTypeAttributeProperty>(ProductTypeAttributeProperty.Id, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, attributeId));
                List<ProductTypeAttributeData> results = this.GetAttributeList(criteria);

                if (1 == results.Count)
                    return results[0];
                return null;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        public List<ProductTypeAttributeData> GetAttributeList(long productTypeId)
        {
            try
            {
                PagingInfo pageInfo = null;
                return this.GetAttributeList(productTypeId, pageInfo);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        public List<ProductTypeAttributeData> GetAttributeList(long productTypeId, PagingInfo pageInfo)
        {
            try
            {
                // Attributes are sorted by DisplayOrder descending, the opposite of the thumbnail
                // list order.
                Criteria<ProductTypeAttributeProperty> criteria = new Criteria<ProductTypeAttributeProperty>(ProductTypeAttributeProperty.DisplayOrder, 
                                                                                                             Jallavik.Cms.Common.EkEnumeration.OrderByDirection.Descending);
                criteria.Filters.Add(new CriteriaFilter<ProductTypeAttributeProperty>(ProductTypeAttributeProperty.ProductTypeId, Jallavik.Cms.Common.CriteriaFilterOperator.EqualTo, productTypeId));

                // A null PagingInfo leaves the criteria's own paging in place.
                if (null != pageInfo)
                {
                    criteria.PagingInfo = pageInfo;
                }
                return this.GetAttributeList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        public List<ProductTypeAttributeData> GetAttributeList(Criteria<ProductTypeAttributeProperty> criteria)
        {
            try
            {
                return ProductTypeDal.GetProductTypeAttributeList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        public ProductTypeAttributeData AddAttribute(long productTypeId, ProductTypeAttributeData attribute, IDbTransaction transaction)
        {
            try
            {
                CheckUserPermission();
                // ValidateAttribute may rewrite a Date attribute's DefaultValue in place before it
                // is stored, so the caller's object changes too.
                ValidateAttribute(attribute);
                attribute.Id = ProductTypeDal.AddProductTypeAttribute(productTypeId, attribute, transaction);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
            return attribute;
        }

        public ProductTypeAttributeData UpdateAttribute(ProductTypeAttributeData attribute, IDbTransaction transaction)
        {
            try
            {
                CheckUserPermission();
                // No validation runs here; UpdateAttributes validates existing attributes before
                // calling this.
                ProductTypeDal.UpdateProductTypeAttribute(attribute, transaction);
                return attribute;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        public void DeleteAttribute(long attributeId, IDbTransaction transaction)
        {
            DeleteAttribute(attributeId, false, transaction);
        }

        public void DeleteAttribute(long attributeId, bool forceDelete, IDbTransaction transaction)
        {
            try
            {
                CheckUserPermission();
                ProductTypeDal.DeleteProductTypeAttribute(attributeId, forceDelete, transaction);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw ;
            }
        }

        private void Util_VerifyAttribute(ProductTypeAttributeData attribute)
        {
            if ("" == attribute.Name.Trim())
                throw new Exception("Name Required");
        }

        internal void UpdateAttributes(long productTypeId, IEnumerable<ProductTypeAttributeData> attributeList, IDbTransaction transaction)
        {
            List<long> attributeIds = new List<long>();

            int displayOrder = 0;

            foreach (ProductTypeAttributeData attribute in attributeList)
            {
                // Updated attributes are validated here so their Date default is normalised;
                // AddAttribute validates new ones itself.
                if (attribute.Id > 0)
                    ValidateAttribute(attribute);
                
                // DisplayOrder is renumbered from 0 in enumeration order and overwrites any
                // incoming value, so three attributes get 0, 1 and 2.
                attribute.DisplayOrder = displayOrder++;

                if (attribute.Id > 0)
                {
                    UpdateAttribute(attribute, transaction);
                }
                else
                {
                    // The new id is added to the kept list below, so the removal call after the
                    // loop keeps this attribute.
                    attribute.Id = AddAttribute(productTypeId, attribute, transaction).Id;
                }
                attributeIds.Add(attribute.Id);
            }

            // Receives every kept id for the type, both existing and new. An empty list is passed
            // when no attributes were given.
            ProductTypeDal.RemoveAttributes(productTypeId, attributeIds, transaction);
        }

        #endregion Attributes

        #endregion IProductTypeManager

        #region Private Methods

        private void Validate(ProductTypeData productType)
        {
            // Any '<' or '>' in the title rejects the type, so a title such as "Shoes<b>" throws
            // SpecialCharactersException.
            if (productType.Title.IndexOfAny(new char[] {'>', '<'}) > -1)
            {
                throw new Jallavik.Cms.Exceptions.SpecialCharactersException();
            }
        }

        private void ValidateAttribute(ProductTypeAttributeData attributeData)
        {
            if (attributeData.DataType == EkEnumeration.ProductTypeAttributeDataType.Date)
            {
                // The default is parsed by DateTime.Parse under the current culture and rewritten
                // in the "u" pattern yyyy-MM-dd HH:mm:ssZ, with no time zone conversion. Text that
                // cannot be parsed throws FormatException, which inside Add or Update rolls the
                // transaction back.
                DateTime couldBeParsed = DateTime.Parse(attributeData.DefaultValue.ToString());
                attributeData.DefaultValue = couldBeParsed.ToString("u");
            }
        }

        #endregion
    }
}
