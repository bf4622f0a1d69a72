/*
 * Contract for moving a table's rows in bulk: GetBulkRows returns a DataSet, and InsertBulkRows
 * takes one and returns an int, with connection, command and table set as properties.
 */
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.DbSync.Core.Provider
{
    public interface IBulkInsertProvider
    {
        DataSet GetBulkRows();
        SqlCommand SelectBulkRows { get; set; }
        int InsertBulkRows(DataSet data);
        IDbConnection Connection { get; set; }
        string ScopeName { get; set; }
        DataSet SourceData { get; set; }
        string TableName { get; set; }
    }
}
