using System;
using System.Linq;
using Jallavik.DbSync.Core;
using System.Data.SqlClient;
using System.Data;
using System.Security;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Core.Diagnostics;
using Microsoft.Synchronization.Data;
using Jallavik.Sync.Framework;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Delegate for the bulk insert agent
    /// </summary>
    [Serializable()]
    public class BulkInsertAgent
    {
        #region Properties and fields
    /// <summary>
    /// The local provider
    /// </summary>
        public BulkInsertProvider LocalProvider { get; set; }
    
    /// <summary>
    /// The remote provider
    /// </summary>
        public Object RemoteProvider { get; set; }
        
       
    
    /// <summary>
    /// The direction.
    /// </summary>
        public BulkInsertDirection Direction { get; set; }
        #endregion

        #region Public Events    

    /// <summary>
    /// Delegate for the Changes Selected event.
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
        public delegate void BulkInsertSelectedEvent(object sender, BulkInsertSelectedEventArgs e);

    /// <summary>
    /// Changes Selected event.
    /// </summary>
        public event BulkInsertSelectedEvent ChangesSelected;

    /// <summary>
    /// Delegate for the Changes Applied event
    /// </summary>
    /// <param name="sender"></param>
    /// <param name="e"></param>
        public delegate void BulkInsertAppliedEvent(object sender, BulkInsertAppliedEventArgs e);

    /// <summary>
    /// Occurs when changes have been applied.
    /// </summary>
        public event BulkInsertAppliedEvent ChangesApplied;
        
        #endregion

        #region protected methods

    /// <summary>
    /// Raises ChangesSelected event.
    /// </summary>
    /// <param name="e">BulkInsertSelectedEventArgs</param>
        protected virtual void RaiseChangesSelected(BulkInsertSelectedEventArgs e)
        {
        if (ChangesSelected != null)
        {
            ChangesSelected(this, e);

        }
        }

    /// <summary>
    /// Raise ChangesApplied event.
    /// </summary>
    /// <param name="e">BulkInsertAppliedEventArgs</param>
        protected virtual void RaiseChangesApplied(BulkInsertAppliedEventArgs e)
        {
        if (ChangesApplied != null)
        {
            ChangesApplied(this, e);

        }
        }
        #endregion

        #region public methods
    /// <summary>
    /// Get bulk data and insert it in remote.
    /// Get bulk data from remote and insert it in local.
    /// </summary>
    /// <returns>Inserted rows per table</returns>
        public int WriteToServer()
        {
            
            int ret = 0;
            DataSet progressTable = null;

            // Any Direction other than Upload is handled as a download: rows are read from the
            // remote side and inserted locally.
            if (this.Direction == BulkInsertDirection.Upload)
            { 
                progressTable = this.LocalProvider.GetBulkRows();               
                // The event args read Tables[0], so a null DataSet or one with no tables throws
                // here, before anything is inserted. Selected is raised before the insert, so
                // handlers see the rows even if the insert then fails.
                RaiseChangesSelected(new BulkInsertSelectedEventArgs(progressTable));

                // RemoteProvider is typed as object so it can hold either an in-process provider
                // or a service proxy. For any other type the as-cast yields null and the call
                // throws NullReferenceException.
                if (this.RemoteProvider is BulkInsertProvider)
                { 
                ret = (this.RemoteProvider as BulkInsertProvider).InsertBulkRows(progressTable);
                }
                else
                {
                    ret = (this.RemoteProvider as BulkInsertProviderProxy).InsertBulkRows(progressTable);
                }
                // Raised only after InsertBulkRows returns, so it is not raised when the insert
                // throws.
                RaiseChangesApplied(new BulkInsertAppliedEventArgs(progressTable));
            }
            else
            {
                
                if (this.RemoteProvider is BulkInsertProvider)
                {
                    progressTable = (this.RemoteProvider as BulkInsertProvider).GetBulkRows();   
                }
                else
                {
                    progressTable = (this.RemoteProvider as BulkInsertProviderProxy).GetBulkRows();   
                }
                RaiseChangesSelected(new BulkInsertSelectedEventArgs(progressTable));
                ret = this.LocalProvider.InsertBulkRows(progressTable);
               
                RaiseChangesApplied(new BulkInsertAppliedEventArgs(progressTable));
            }
           

            return ret;
        }

        
        #endregion
    }

}
