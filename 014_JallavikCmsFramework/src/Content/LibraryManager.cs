using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Content;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Content
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD action on LE Library
    /// </summary>
    public class LibraryManager : CmsApi<LibraryManager>
    {
        #region Properties
        /// <summary>
        /// Null until first read, then cached.
        /// </summary>
        private ILibraryManager _libraryManagerService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected ILibraryManager LibraryManagerService
        {
            get
            {
                if (_libraryManagerService == null)
                {
                    // Assigns and returns on first access; later reads use the cached field.
                    return (_libraryManagerService = ObjectFactory.GetLibraryManager(RequestInformation));
                }
                return _libraryManagerService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the LibraryManager Class
        /// </summary>
        public LibraryManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the LibraryManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public LibraryManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD
        /// <summary>
        /// Adds new Item's Library
        /// Permission - administrator
        /// </summary>
        /// <param name="libraryData">A LibraryData object with the information needed for the creation of a new
        /// Item's Library</param>
        /// <returns>Value of type LibraryData containing information for the new Item's Library</returns>
        public LibraryData Add(LibraryData libraryData)
        {
            try
            {
                // Returns the library data produced by the service.
                return LibraryManagerService.Add(libraryData);
            }
            catch (Exception ex)
            {
                // Logged so the failure is recorded even if the caller catches it.
                EkException.LogException(ex);
                // Rethrown with the original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Item's Library
        /// Permission - administrator
        /// </summary>
        /// <param name="libraryData">A LibraryData object with the information needed for the update of the
        /// Item's Library</param>
        /// <returns>A LibraryData object value</returns>
        public LibraryData Update(LibraryData libraryData)
        {
            try
            {
                return LibraryManagerService.Update(libraryData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Item's Library
        /// Permission - administrator
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item's library to delete</param>
        public void Delete(long id)
        {
            try
            {
                LibraryManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Item's Library
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item's library needed</param>
        /// <returns>Returns a LibraryData object with the information populated within</returns>
        public LibraryData GetItem(long id)
        {
            try
            {
                // An unknown id is handled by the service, and its error is logged and rethrown
                // here.
                return LibraryManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Library objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a LibraryCriteria criteria object that contains the sorting and filtering for the query
        /// to retrieve a list of objects</param>
        /// <returns>A list(of LibraryData) objects with the array of returned objects found namely within the LibraryData collection</returns>
        public List<LibraryData> GetList(LibraryCriteria criteria)
        {
            try
            {
                // The criteria are passed as given.
                return LibraryManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Item's Library
        /// </summary>
        /// <param name="contentId">a Long data type that is the Id of the content the library item belongs to</param>
        /// <param name="languageId">the language Id of the content</param>
        /// <returns>Returns a LibraryData object with the information populated within</returns>
        public LibraryData GetLibraryItemByContentId(long contentId, int languageId = -9999)
        {
            // languageId defaults to -9999 when omitted, and that value is passed to the service
            // unchanged; what it selects is decided there.
            try
            {
                return LibraryManagerService.GetLibraryItemByContentId(contentId, languageId);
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
