using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Flag;
using static Jallavik.Cms.ObjectFactory;

namespace Jallavik.Cms.Framework.Flag
{
    /// <summary>
    /// Contains all the methods needed to perform CRUD actions on Flag Definitions
    /// </summary>
    public class FlagDefinitionManager : CmsApi<FlagDefinitionManager>
    {
        #region Properties
        /// <summary>
        /// Null until the property is first read, then reused.
        /// </summary>
        private IFlagDefinitionManager _flagDefinitionManagerService = null;

        /// <summary>
        /// Gets the manager for item-specific tasks such as Add, Update, Delete, etc...
        /// </summary>
        protected IFlagDefinitionManager FlagDefinitionManagerService
        {
            get
            {
                if (_flagDefinitionManagerService == null)
                {
                    // The assignment and the return happen in one step on first use; later reads
                    // take the cached field.
                    return (_flagDefinitionManagerService = ObjectFactory.GetFlagDefinitionManager(RequestInformation));
                }
                return _flagDefinitionManagerService;
            }
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Default constructor for the FlagDefinitionManager Class
        /// </summary>
        public FlagDefinitionManager()
            : base()
        {
        }

        /// <summary>
        /// Alternative constructor for the FlagDefinitionManager Class. Allows for setting the access mode to Administrator
        /// </summary>
        /// <param name="mode"></param>
        public FlagDefinitionManager(ApiAccessMode mode) : base(mode) { }

        #endregion

        #region CRUD
        /// <summary>
        /// Adds new Item
        /// </summary>
        /// <param name="FlagDefinitionData">A FlagDefinitionData object with the information needed for the creation of a new
        /// Item</param>
        /// <returns>Value of type FlagDefData(derived from ContentData) containing information for the new Item</returns>
        public FlagDefData Add(FlagDefData FlagDefinitionData)
        {
            try
            {
                // No validation here; the service decides how a null argument is handled.
                return FlagDefinitionManagerService.Add(FlagDefinitionData);
            }
            catch (Exception ex)
            {
                // The exception is logged before it leaves this layer, so it is recorded even if
                // the caller swallows it.
                EkException.LogException(ex);
                // A bare throw keeps the original stack trace; throw ex would reset it.
                throw;
            }
        }

        /// <summary>
        /// Updates an existing Item
        /// </summary>
        /// <param name="FlagDefinitionData">A FlagDefinitionData object with the information needed for the update of the
        /// Item</param>
        /// <returns>A FlagDefData(derived from ContentData) object value</returns>
        public FlagDefData Update(FlagDefData FlagDefinitionData)
        {
            try
            {
                return FlagDefinitionManagerService.Update(FlagDefinitionData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Deletes an existing Item
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item to delete</param>
        public void Delete(long id)
        {
            try
            {
                // Delete follows the same log-then-rethrow pattern; nothing is returned to show
                // whether a row existed.
                FlagDefinitionManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets an existing Item
        /// </summary>
        /// <param name="id">a Long data type that is the Id of the item needed</param>
        /// <returns>Returns a FlagDefData (derived from ContentData) object with the information populated within</returns>
        public FlagDefData GetItem(long id)
        {
            try
            {
                return FlagDefinitionManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        /// <summary>
        /// Gets a list of Item objects based on a set of sorting and filter criteria
        /// </summary>
        /// <param name="criteria">a FlagDefCriteria criteria object that contains the sorting and filtering for the query
        /// to retrieve a list of objects</param>
        /// <returns>A list(of FlagDefData) objects with the array of returned objects found namely within the ContentData collection</returns>
        public List<FlagDefData> GetList(FlagDefinitionCriteria criteria)
        {
            try
            {
                // The criteria are passed unchanged; filters and sorting are applied by the
                // service.
                return FlagDefinitionManagerService.GetList(criteria);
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
