using System;
using Jallavik.DbSync.Core;
using System.Data.SqlClient;
using System.Data;
using System.Security;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Core.Diagnostics;
using Jallavik.DbSync.Framework.DataSyncService;


namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Bulk insert provider proxy to service
    /// </summary>
    /// <remarks></remarks>
    public class BulkInsertProviderProxy
    {
    
    /// <summary>
    /// The service proxy
    /// </summary>
    /// <remarks></remarks>
        private DataSyncServiceClient _serviceProxy;

     /// <summary>
     /// The DataSync Request handler
     /// </summary>
        private DataSyncRequest _syncRequest;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="serviceProxy">DataSyncServiceClient proxy</param>
        /// <param name="syncRequest">DataSync request handler</param>
        public BulkInsertProviderProxy(Object serviceProxy, DataSyncRequest syncRequest)
        {
            // The cast throws InvalidCastException here, at construction, for an object of any
            // other type. A null passes the cast and fails only on the first call.
            _serviceProxy = (DataSyncServiceClient)serviceProxy;
            _syncRequest = syncRequest;
        }

        /// <summary>
        /// Gets the ProgressTable DataSet object's rows.
        /// </summary>
        /// <returns></returns>
        public DataSet GetBulkRows()
        {
            // The whole DataSet comes back in a single service call.
            return _serviceProxy.GetBulkRows();
        }

        /// <summary>
        /// Insert the rows into the ProgressTable DataSet object.
        /// </summary>
        /// <param name="d">Dataset</param>
        /// <returns></returns>
        public int InsertBulkRows(DataSet d)
        {
            // The returned count is whatever the service reports; it is passed through unchanged.
            return _serviceProxy.InsertBulkRows(d);
        }
   }

}
