using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD action on Meta Data type
    /// </summary>
    public class MetadataTypeManager : CmsApi<MetadataTypeManager>
    {
        #region Properties
        /// <summary>
        /// Lazily created and cached for this instance.
        /// </summary>
        private IMetadataTypeManager _metadataTypeService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected IMetadataTypeManager MetadataTypeService
        {
            get
            {
                if (_metadataTypeService == null)
                {
                    // Built from RequestInformation on first use only.
                    _metadataTypeService = ObjectFactory.GetMetadataTypeManager(RequestInformation);
                }
                return _metadataTypeService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the MetadataTypeManager Class
        /// </summary>
        public MetadataTypeManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the MetadataTypeManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public MetadataTypeManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD
        /// <summary>
        /// Add a new Meta Data Type
        /// Permissions - Administrator.
        /// </summary>
        /// <param name="metadata">A ContentMetaData object with the information needed for the creation of a new Meta Data Type</param>
        /// <returns>ContentMetaData object</returns>
        public ContentMetaData Add(ContentMetaData metadata)
        {
            try
            {
                // Per the summary, adding needs administrator rights, which the service enforces.
                return MetadataTypeService.Add(metadata);
            }
            catch (Exception ex)
            {
                // Logged before it leaves this layer.
                EkException.LogException(ex);
                // A bare throw keeps the stack trace.
                throw;
            }
        }

        /// <summary>
        /// Update the existing Meta Data Type
        /// Permissions - Administrator.
        /// </summary>
        /// <param name="metadata">A ContentMetaData object with the information needed for the update of an existing Meta Data Type</param>
        /// <returns>ContentMetaData object</returns>
        public ContentMetaData Update(ContentMetaData metadata)
        {
            try
            {
                return MetadataTypeService.Update(metadata);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Meta Data Type
        /// Permissions - Administrator.
        /// </summary>
        /// <param name="metadataTypeId">Metadata Type ID value</param>
        /// <returns>None</returns>
        public void Delete(long metadataTypeId)
        {
            try
            {
                // Errors for an unknown type id come from the service and are logged and rethrown
                // here.
                MetadataTypeService.Delete(metadataTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Meta Data Type
        /// Permissions - Login user.
        /// </summary>
        /// <param name="metadataTypeId">Meta Data type Id</param>
        /// <returns>ContentMetaData object</returns>
        public ContentMetaData GetItem(long metadataTypeId)
        {
            try
            {
                // Per the summary, reading needs only a logged-in user, unlike Add, Update and
                // Delete.
                return MetadataTypeService.GetItem(metadataTypeId);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Meta Data Types based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a MetadataTypeCriteria criteria object that contains the sorting and filtering for the query
        /// to retrieve a list of objects</param>
        /// <returns>A list(of ContentMetaData) objects</returns>
        public List<ContentMetaData> GetList(MetadataTypeCriteria criteria)
        {
            try
            {
                // The criteria are forwarded unchanged.
                return MetadataTypeService.GetList(criteria);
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
