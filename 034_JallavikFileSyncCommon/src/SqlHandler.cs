/*
 * Reports whether a named database object exists, caching each answer by connection name and
 * object name for about a minute. Each call first purges cache entries older than one minute. It
 * then answers from the cache, or runs an object_id query through the Enterprise Library Database
 * and stores the result. Empty arguments or any failure give null rather than an exception.
 */
using System;
using System.Collections.Concurrent;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Linq;
using Microsoft.Practices.EnterpriseLibrary.Data;


namespace Jallavik.FileSync.Common
{
    public static class SqlHandler
        {
          /// <summary>
          /// Shared by all callers: the key is "connection::object" and the value holds the
          /// existence flag and the UTC time it was stored.
          /// </summary>
          private static ConcurrentDictionary<string, Tuple<bool, DateTime>> _internalCache = new ConcurrentDictionary<string, Tuple<bool, DateTime>>();

        public static bool? CheckObjectExistence(string dbObjectName, string connStringName)
             {
               if (string.IsNullOrEmpty(dbObjectName) || string.IsNullOrEmpty(connStringName))
                   {
                     return null;
                   }
                try
                {
                    DateTime expiretime = DateTime.UtcNow.AddMinutes(-1);
                    Tuple<bool, DateTime> results = null;
                    // All is used here only to walk every expired entry, and ConcurrentDictionary
                    // allows removing entries while enumerating it. Example: an entry stored 70
                    // seconds ago is removed and queried again, while one stored 50 seconds ago is
                    // reused.
                    _internalCache.Where(t => t.Value.Item2 < expiretime).All(t =>
                        {
                           _internalCache.TryRemove(t.Key, out results);
                           return true;
                        });

                    var key = connStringName + "::" + dbObjectName;
                    results = null;
                    if (!_internalCache.TryGetValue(key, out results))
                    {
                        var dbProviderFactory = new DatabaseProviderFactory();
                        Database database = dbProviderFactory.Create(connStringName);

                        object scalarResult;
                        // object_id returns NULL for a name it cannot resolve, so the query gives
                        // 1 for an existing object and 0 otherwise.
                        using (DbCommand command = database.GetSqlStringCommand(
                        "select case when object_id(@objectName) is null then 0 else 1 end as is_exists"))
                        {
                            database.AddInParameter(command, "@objectName", DbType.String, dbObjectName);
                            scalarResult = database.ExecuteScalar(command);
                        }

                        if (scalarResult != null)
                        {
                            int? resultValue = scalarResult as int?;
                            results = new
                              Tuple<bool, DateTime>(((resultValue.HasValue && resultValue.Value > 0) ? 1 : 0) != 0,
                              DateTime.UtcNow);
                            // Two callers that miss on the same key may both run the query;
                            // whichever writes last sets the cached value.
                            _internalCache.AddOrUpdate(key, results, (oldkey, oldvalue) => results);
                        }
                    }
                    return results.Item1;
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, dbObjectName, connStringName);
                    return null;
                }

        }
    
     }
}
