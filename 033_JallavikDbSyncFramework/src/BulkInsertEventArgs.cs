using System;
using Jallavik.DbSync.Core;
using System.Data.SqlClient;
using System.Data;
using System.Security;

namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Bulk Insert Selected Event Args
    /// </summary>
    public class BulkInsertSelectedEventArgs : EventArgs
    {
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="d">The DataSet of data.</param>
        public BulkInsertSelectedEventArgs(DataSet d)
        {
            ProgressTable = d;
            // Counts only the first table's rows, so rows in further tables of the DataSet are not
            // included. A null DataSet or one with no tables throws here.
            Inserts = d.Tables[0].Rows.Count;
        }
    
    /// <summary>
    /// Gets or sets the ProgressTable DataSet object.
    /// </summary>
        public DataSet ProgressTable { get; protected set; }
    
    /// <summary>
    /// Gets or sets the count of Insert rows.
    /// </summary>
        public int Inserts { get; protected set; }
        
        
    }

    /// <summary>
    /// Bulk insert event args
    /// </summary>
    public class BulkInsertAppliedEventArgs : EventArgs
    {
    /// <summary>
    /// Constructor
    /// </summary>
    /// <param name="d">The Dataset of data</param>
        public BulkInsertAppliedEventArgs(DataSet d)
        {
            ProgressTable = d;
            // Taken from the same first table as the selected event, so this is the number of rows
            // handed over, not the count the receiver reports as inserted.
            Inserts = d.Tables[0].Rows.Count;
        }

    /// <summary>
    /// Gets or sets ProgressTable DataSet object.
    /// </summary>
        public DataSet ProgressTable { get; protected set; }
    
    /// <summary>
    /// Gets or sets count of Insert rows.
    /// </summary>
        public int Inserts { get; protected set; }
        
       
        
    }
}
