using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.DataIO;
using Jallavik.Cms.Settings.DxH;
using System.Collections.Generic;

namespace Jallavik.Cms.BusinessObjects.Settings.DxH
{
    /// <summary>
    /// Business object for connections to the integration hub. Data access goes through a lazily
    /// created DxHConnectionDal.
    /// </summary>
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1062:ValidateArgumentsOfPublicMethods", MessageId = "0#")]
    public class DxHConnection : CmsBusinessObject, IDxHConnection
    {
        #region Private Members

        private DxHConnectionDal _DxHConnectionDal;

        #endregion

        #region Constructor

        /// <summary>
        /// Private, so instances come only from the RequestInformation constructor.
        /// </summary>
        private DxHConnection()
            : base()
        {
        }

        public DxHConnection(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion
        /// <summary>
        /// Created on first use from base.RequestInformation and reused for the life of the object.
        /// Unlike CustomProperty, there is no null check on RequestInformation here.
        /// </summary>
        private DxHConnectionDal DxHConnectionDal
        {
            get
            {
                if (null == _DxHConnectionDal)
                {
                    _DxHConnectionDal = new DxHConnectionDal(base.RequestInformation);
                }
                return _DxHConnectionDal;
            }
        }

        #region IDxHConnection Members

        /// <summary>
        /// Adds a DxHConnectionData object.
        /// </summary>
        /// <param name="dxhConnectionData">The DxHConnectionData to add.</param>
        /// <returns>The DxHConnectionData object that was just added with new ID populated.</returns>
        public DxHConnectionData Add(DxHConnectionData dxhConnectionData)
        {
            // ValidateDataObject runs before the try. If validation throws, WriteEndMethod is
            // skipped and the end of the method is never logged.
            Log.WriteStartMethod();

            // validate DxHConnection
            ValidateDataObject(dxhConnectionData);

            try
            {
                // Returns the object from the DAL, which holds the new ID.
                return DxHConnectionDal.Add(dxhConnectionData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates a DxHConnectionData object
        /// </summary>
        /// <param name="dxhConnectionData">The DxHConnectionData object to update with updated data.</param>
        /// <returns>The updated DxHConnection.</returns>
        public DxHConnectionData Update(DxHConnectionData dxhConnectionData)
        {
            // Validation happens before the try, so a failure is not followed by an end-method log
            // entry.
            Log.WriteStartMethod();

            // validate DxHConnection
            ValidateDataObject(dxhConnectionData);

            try
            {
                return DxHConnectionDal.Update(dxhConnectionData);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes a DxHConnectionData with the passed in ID.
        /// </summary>
        /// <param name="id">The ID of the DxHConnectionData object to delete.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();

            try
            {
                // What happens when id does not exist is up to the DAL.
                DxHConnectionDal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a DxHConnection on a passed in ID.
        /// </summary>
        /// <param name="id">The ID of the DxHConnectionData object to get.</param>
        /// <returns>The DxHConnectionData object that matches the passed in ID.</returns>
        public DxHConnectionData GetItem(long id)
        {
            // Uses a list query filtered on ID equal to id, and returns the first match or null.
            Log.WriteStartMethod();

            try
            {
                DxHConnectionCriteria criteria = new DxHConnectionCriteria();
                criteria.AddFilter(DxHConnectionProperty.ID, CriteriaFilterOperator.EqualTo, id);
                List<DxHConnectionData> myDxHConnectionList = GetList(criteria);

                if (myDxHConnectionList.Count > 0)
                {
                    return (myDxHConnectionList[0]);
                }
                else
                {
                    return null;
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of DxHConnections based on the passed in criteria.
        /// </summary>
        /// <param name="criteria">The criteria to filter DxHConnections on.</param>
        /// <returns>The DxHConnections that meets the passed in criteria.</returns>
        public List<DxHConnectionData> GetList(DxHConnectionCriteria criteria)
        {
            Log.WriteStartMethod();

            try
            {
                return DxHConnectionDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of DxHConnections based on the passed in criteria.
        /// </summary>
        /// <param name="criteria">The criteria to filter DxHConnections on.</param>
        /// <returns>The DxHConnections that meets the passed in criteria.</returns>
        List<DxHConnectionData> IDxHConnection.GetListRef(ref DxHConnectionCriteria criteria)
        {
            return this.GetList(criteria);
        }
        #endregion
    }
}
