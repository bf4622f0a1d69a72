/*
 * Reads a GUID that identifies a SQL Server database. The query returns server_id from a settings
 * table when that table has such a column, and otherwise returns the database_guid recorded for
 * the connection's own database. DatabaseGuid opens a connection from the given string, passes the
 * connection's Database name as @dbname, and returns the single scalar value.
 */
using System;
using System.Data;
using System.Data.SqlClient;

namespace Jallavik.FileSync.Common
{
    public class DbSyncUtils
    {
        public static Guid DatabaseGuid(String connectionString)
        {
            // Use settings.server_id if exists (v4.1 and later DBs)
            // or
            // Use database_guid if settings.server_id does not exist (v4.0 and earlier DBs)
            String queryString = @"declare @server_id uniqueidentifier,@sql nvarchar(500)
                            if(exists(select column_id from sys.columns sc join sys.objects so on (sc.object_id=so.object_id) where so.name='settings' and sc.name='server_id'))
                            begin
                                set @sql='select @server_id =server_id from settings' 
                            end
                            else
                            begin
                                set @sql='select @server_id =drs.database_guid from master.sys.databases AS dtb LEFT OUTER JOIN sys.database_recovery_status AS drs ON drs.database_id = dtb.database_id WHERE (dtb.name=@dbname)'
                            end
                            exec sp_executesql @sql ,N'@server_id uniqueidentifier out,@dbname nvarchar(100)', @server_id  out,@dbname;select @server_id as server_id";
            Guid result = Guid.Empty;
            using (SqlConnection connection = new SqlConnection(connectionString))
            {
                using (SqlCommand command = new SqlCommand(queryString, connection))
                {
                    // Bound in both cases, because the sp_executesql call passes @dbname whichever
                    // branch built the statement; only the fallback statement reads it.
                    command.Parameters.Add("@dbname", SqlDbType.NVarChar).Value = connection.Database;
                    connection.Open();
                    // A NULL result comes back as DBNull, which this cast rejects with an
                    // exception, so in practice the method returns a real GUID or throws.
                    result = (Guid)command.ExecuteScalar();
                }
            }
            return result;
        }
    }
}
