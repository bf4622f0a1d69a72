namespace Jallavik.Cms.Framework.Services.Settings.DxH
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.DxH;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// DxH User Connection Service Client Class
    /// </summary>
    public class DxHUserConnectionServiceClient : ServiceClient<IDxHUserConnection>, IDxHUserConnection
    {
        /// <summary>
        /// Unity uses the parameterless constructor; the token overload passes an authentication
        /// token to the base.
        /// </summary>
        [InjectionConstructor]
        public DxHUserConnectionServiceClient()
            : base("DxHUserConnectionService.svc")
        {
        }

        public DxHUserConnectionServiceClient(string authenticationToken)
            : base("DxHUserConnectionService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds a new DxH UserConnection.
        /// </summary>
        /// <param name="dxhUserConnectionData">The DxH UserConnection to add.</param>
        public void Add(DxHUserConnectionData dxhUserConnectionData)
        {
            // Unlike the other Add methods, this returns nothing, so the caller's object gets no
            // Id from the service.
            try
            {
                this.ServiceInstance.Add(dxhUserConnectionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates a DxH UserConnection item.
        /// </summary>
        /// <param name="dxhUserConnectionData">The DxH UserConnection to update.</param>
        public void Update(DxHUserConnectionData dxhUserConnectionData)
        {
            // Returns nothing; any changes the service makes are not reflected on the caller's
            // object.
            try
            {
                this.ServiceInstance.Update(dxhUserConnectionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the requested DxH UserConnection.
        /// </summary>
        /// <param name="id">The ID of the DxH UserConnection to delete.</param>
        public void Delete(long id)
        {
            try
            {
                this.ServiceInstance.Delete(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get a DxH UserConnection by Id.
        /// </summary>
        /// <param name="id">The Id of the DxH UserConnection.</param>
        /// <returns>The DxH UserConnection.</returns>
        public DxHUserConnectionData GetItem(long id)
        {
            try
            {
                return this.ServiceInstance.GetItem(id);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Get all DxH UserConnection items based on the provided criteria.
        /// </summary>
        /// <param name="criteria">The search criteria.</param>
        /// <returns>List with all DxH UserConnections matching the specified criteria</returns>
        public List<DxHUserConnectionData> GetList(Criteria<DxHUserConnectionProperty> criteria)
        {
            // Copies the total record count from the service's returned criteria into the caller's
            // criteria.
            try
            {
                // Uses the generic Criteria type directly, so any Criteria of this property type
                // is accepted without a cast.
                Criteria<DxHUserConnectionProperty> criteriaTemplate = criteria;
                var results = this.ServiceInstance.GetListRef(ref criteriaTemplate);
                criteria.PagingInfo.TotalRecords = criteriaTemplate.PagingInfo.TotalRecords;
                return results;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Routes through GetList so the paging total is copied the same way.
        /// </summary>
        List<DxHUserConnectionData> IDxHUserConnection.GetListRef(ref Criteria<DxHUserConnectionProperty> criteria)
        {
            return this.GetList(criteria);
        }
    }

}
