namespace Jallavik.Cms.Framework.Services.Settings.DxH
{
    using System.Collections.Generic;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Settings.DxH;

    using Microsoft.Practices.Unity;

    /// <summary>
    /// DxH Connection Service Client Class
    /// </summary>
    public class DxHConnectionServiceClient : ServiceClient<IDxHConnection>, IDxHConnection
    {
        /// <summary>
        /// Unity resolves this constructor; the token constructor is for explicit use with an
        /// authentication token.
        /// </summary>
        [InjectionConstructor]
        public DxHConnectionServiceClient()
            : base("DxHConnectionService.svc")
        {
        }

        public DxHConnectionServiceClient(string authenticationToken)
            : base("DxHConnectionService.svc", authenticationToken)
        {
        }

        /// <summary>
        /// Adds the connection, closing the channel after the call.
        /// </summary>
        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            try
            {
                DxHConnectionData result = this.ServiceInstance.Add(dxhConnectionData);
                // Copies the new Id onto the caller's object, so the instance the caller passed in
                // can be used for later updates or deletes.
                dxhConnectionData.Id = result.Id;
                return result;
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Updates a DxH Connection item.
        /// </summary>
        /// <param name="dxhConnectionData">An object representing the DxH Connection to update..</param>
        /// <returns>An object representing the updated DxH Connection</returns>
        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            try
            {
                return this.ServiceInstance.Update(dxhConnectionData);
            }
            finally
            {
                this.CloseService();
            }
        }

        /// <summary>
        /// Deletes the requested DxH Connection.
        /// </summary>
        /// <param name="id">The ID of the DxH Connection to delete.</param>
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
        /// Get a DxH Connection by Id.
        /// </summary>
        /// <param name="id">The Id of the DxH Connection.</param>
        /// <returns>The DxH Connection.</returns>
        public DxHConnectionData GetItem(long id)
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
        /// Get all DxH Connection items based on the provided criteria.
        /// </summary>
        /// <param name="criteria">The search criteria.</param>
        /// <returns>List with all DxH Connections matching the specified criteria</returns>
        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            // Copies the service's total record count back into the caller's criteria after the
            // ref call.
            try
            {
                DxHConnectionCriteria criteriaTemplate = criteria;
                // The service returns its own criteria instance by ref. Paging totals are read
                // from that instance, not from the caller's.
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
        /// Explicit interface member routed through GetList so the total is copied back the same
        /// way.
        /// </summary>
        List<DxHConnectionData> IDxHConnection.GetListRef(ref DxHConnectionCriteria criteria)
        {
            return this.GetList(criteria);
        }
    }

}
