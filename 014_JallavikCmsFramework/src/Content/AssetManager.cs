using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD action on Asset Metadata
    /// </summary>
    public class AssetManager : CmsApi<AssetManager>
    {
        #region Properties
        /// <summary>
        /// Lazily created and cached for this instance.
        /// </summary>
        private IAssetManager _assetService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected IAssetManager AssetService
        {
            get
            {
                if (_assetService == null)
                {
                    // Built from RequestInformation on first access only.
                    _assetService = ObjectFactory.GetAssetManager(RequestInformation);
                }

                return _assetService;
            }
        }
        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the AssetManager Class
        /// </summary>
        public AssetManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the AssetManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public AssetManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD
        
        /// <summary>
        /// Adds new Content Asset
        /// Permissions - Login user
        /// </summary>
        /// <param name="assetData">A ContentAssetData object with the information needed for
        /// the creation of a new Asset</param>
        /// <returns>Value of type ContentAssetData containing information for the new Asset</returns>
        public ContentAssetData Add(ContentAssetData assetData)
        {
            try
            {
                // The new asset data comes back from the service; the object passed in is not
                // assumed to be updated.
                return AssetService.Add(assetData);
            }
            catch (Exception ex)
            {
                // Logged before the exception leaves this layer.
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Asset
        /// Permissions - Login user
        /// </summary>
        /// <param name="assetData">A ContentAssetData object with the information needed for the update of the Asset</param>
        /// <returns>ContentAssetData object value</returns>
        public ContentAssetData Update(ContentAssetData assetData)
        {
            try
            {
                return AssetService.Update(assetData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Asset
        /// Permissions - Login user
        /// </summary>
        /// <param name="contentId">Id of the Asset to delete</param>
        /// <returns>None</returns>
        public void Delete(long contentId)
        {
            try
            {
                 // Errors for a missing asset come from the service and are logged and rethrown
                 // here.
                 AssetService.Delete(contentId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Asset
        /// Permissions - Login user
        /// </summary>
        /// <param name="id">Long data type that is the Id of the Asset needed</param>
        /// <param name="returnMetadata">passing true will bring back the details of the content. Default value is false.</param>
        /// <returns>Returns a ContentAssetData object with the information populated within</returns>
        public ContentAssetData GetItem(long id, bool returnMetadata = false)
        {
            try
            {
                // returnMetadata defaults to false, so callers that omit it get no metadata.
                return AssetService.GetItem(id, returnMetadata);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Content Asset objects based on a set of sorting and filter criteria
        /// Permissions - Login user
        /// </summary>
        /// <param name="criteria">a ContentAssetCriteria criteria object that contains the sorting and filtering
        /// for the query to retrieve a list of ContentAssetData objects</param>
        /// <returns>A list(of ContentAssetData) objects with the array of returned ContentAssetData</returns>
        public List<ContentAssetData> GetList(AssetCriteria criteria)
        {
            try
            {
                // The criteria are forwarded unchanged.
                return AssetService.GetList(criteria);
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
