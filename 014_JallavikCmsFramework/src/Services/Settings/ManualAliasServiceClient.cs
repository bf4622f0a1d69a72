using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.Framework.Services.Settings
{
    /// <summary>
    /// Enhanced Service Client for Manual Alias.
    /// </summary>
    public class ManualAliasServiceClient : ServiceClient<IManualAliasManager>, IManualAliasManager
    {
        /// <summary>
        /// Parameterless constructor used by Unity; it targets ManualAliasService.svc.
        /// </summary>
        [InjectionConstructor]
        public ManualAliasServiceClient()
            : base("ManualAliasService.svc")
        {
        }

        public ManualAliasServiceClient(string authenticationToken)
            : base("ManualAliasService.svc", authenticationToken)
        {
        }

        #region Add

        /// <summary>
        /// Adds the specified alias.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns>The UrlAliasManualData object that was added.</returns>
        public UrlAliasManualData Add(UrlAliasManualData data)
        {
            try
            {
                return this.ServiceInstance.Add( data );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region Update

        /// <summary>
        /// Updates the specified record with the content provided in a UrlAliasManualData object.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns>The UrlAliasManualData object for the alias record</returns>
        public UrlAliasManualData Update(UrlAliasManualData data)
        {
            try
            {
                return this.ServiceInstance.Update( data );
            }
            finally
            {
                this.CloseService();
            }        
        }
        #endregion

        #region Delete

        /// <summary>
        /// Deletes the data for the specified record.
        /// </summary>
        /// <param name="id">The id.</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete( id );
            }
            finally
            {
                this.CloseService();
            }        
        }

        #endregion

        #region GetItem

        /// <summary>
        /// Retrieves the UrlAliasManualData object specified by the passed ID.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns>The UrlAliasManualData object matching the input ID.</returns>
        public UrlAliasManualData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem( id );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetList

        /// <summary>
        /// Gets a list of UrlAliasManualData objects matching the criteria set in the ManualAliasCriteria parameter.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <returns>A collection of UrlAliasManualData objects matching the specified criteria.</returns>
        public List<UrlAliasManualData> GetList(ManualAliasCriteria criteria)
        {
            try
            {
                // The criteria is passed by value, so no paging total is copied back to the
                // caller.
                return this.ServiceInstance.GetList( criteria );
            }
            finally
            {
                this.CloseService();
            }
        }

        #endregion

        #region GetDefaultAlias

        /// <summary>
        /// Get the default for the specified object from the manual alias metadata.
        /// </summary>
        /// <param name="id">The id of the object to get the default alias for.</param>
        /// <returns>The UrlAliasManualData object containing the record from the manual alias table
        /// marked as the default for this object.</returns>
        public UrlAliasManualData GetDefaultAlias(long id)
        {
            try
            {
                // Returns the alias record marked as the default for the given object id.
                return this.ServiceInstance.GetDefaultAlias( id );
            }
            finally
            {
                this.CloseService();
            }        
        }

		#endregion

        #region ClearCache

        /// <summary>
        /// Clears the service's alias cache; like every call here, it closes the channel
        /// afterwards.
        /// </summary>
        public void ClearCache()
        {
            try
            {
                this.ServiceInstance.ClearCache();
            }
            finally
            {
                this.CloseService();
            }              
        }

        #endregion

        #region ICmsObject

        /// <summary>
        /// Maps ICmsObject.RequestInformation to the base class property.
        /// </summary>
        EkRequestInformation ICmsObject.RequestInformation
        {
            get
            {
                return RequestInformation;
            }
            set
            {
                RequestInformation = value;
            }
        }

        #endregion ICmsObject
    }
}
