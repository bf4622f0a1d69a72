/*
 * Builds, for one sync entity, a lookup from table name to query builder of type T, found by
 * reflection over linker types and reused through a static cache. Each closed T has its own cache
 * and lock. The constructor parses the version detail first and then fills the lookup, because
 * both the cache key and every created builder depend on it. On the first build for a key, the
 * builders come from each linker type's TableName property and CreateQueryBuilder method. On later
 * builds, when caching is enabled in config, deep copies of the cached builders are added instead.
 * Subclasses then fetch a builder by table name through GetQueryBuilder.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text;
using Jallavik.FileSync.Common;

namespace Jallavik.DbSync.Core
{
    [Serializable]
    public abstract class BaseSyncEntityQueryBuilder<T> where T : class, IQueryBuilder
    {
        private string _syncEntity;
        private string _dbVersion;
        /// <summary>
        /// Set only on the reflection path. When the lookup is filled from the cache, it stays
        /// null.
        /// </summary>
        protected List<Type> _linkerTypes;

        /// <summary>
        /// This dictionary is used as a pseduo cache for the different query builders associated with query building.
        /// The key here, which is CmsInterfaceType + VersionDetail. 
        /// The value here is the list of QueryBuilders associated with the given interface and version detail.
        /// The QueryBuilders are deep copied when calling the GetBuilderCopy() method.
        /// </summary>
        private static Dictionary<string, List<CachedQueryBuilder<T>>> _queryBuilderCacheLookUp = new Dictionary<string, List<CachedQueryBuilder<T>>>();

        /// <summary>
        /// Guards the cache dictionary. Monitor locks are reentrant, so the cache helpers can lock
        /// again while PopulateQueryBuilderLookUp already holds this lock without deadlocking.
        /// </summary>
        private static object _queryBuilderCacheLookUpSyncLock = new object();
        private CmsVersion? _siteVersion = null;

        /// <summary>
        /// Maps the given table to its querybuilder
        /// </summary>
        private Dictionary<string, T> _queryBuilderLookUp = new Dictionary<string, T>();

        /// <summary>
        /// Parsed once in the constructor. It must be set before PopulateQueryBuilderLookUp runs,
        /// since both the cache key and each CreateQueryBuilder call use it.
        /// </summary>
        protected VersionDetail _versionDetail;

        protected BaseSyncEntityQueryBuilder(string entity, string dbVersion, CmsVersion? siteVersion)
        {
            _syncEntity = entity;
            _dbVersion = dbVersion;
            _siteVersion = siteVersion;
            // siteVersion must have a value: reading .Value on an empty nullable throws
            // InvalidOperationException before any builder is created.
            _versionDetail = VersionParser.ParseVersionString(_dbVersion, _siteVersion.Value);
            PopulateQueryBuilderLookUp(typeof(T));
        }

        protected void PopulateQueryBuilderLookUp(Type queryBuilderInterfaceType)
        {
            // The key is the interface's full name followed directly by the version detail's
            // string form. Two instances for the same interface and version detail share one cache
            // list.
            string key = queryBuilderInterfaceType.FullName + _versionDetail;

            StringBuilder linkerTypeText = new StringBuilder();
            // The check and the build run under one lock, so two instances built at the same
            // moment for the same key cannot both fill the cache list and double its entries.
            lock (_queryBuilderCacheLookUpSyncLock)
            {
                //Check if it's in the cache and build the querybuilders from the cached items.
                if (BuiltQueryBuildersFromCache(key))
                {
                    return;
                }

                DebugWriter.WriteLine("info", "Using Reflection Start");
                _linkerTypes = DatabaseSyncReflector.GetLinkerTypes(queryBuilderInterfaceType);
                for (int i = 0; i < _linkerTypes.Count; i++)
                {
                    // TableName and CreateQueryBuilder are reached without an instance of the
                    // linker type: the target is the Type object or an empty string. Both must
                    // therefore be static. A type lacking either member is skipped.
                    PropertyInfo propInfo = _linkerTypes[i].GetProperties().Where(p => p.Name == "TableName").FirstOrDefault();
                    if (propInfo != null)
                    {
                        MethodInfo methodInfo = _linkerTypes[i].GetMethods().Where(p => p.Name == "CreateQueryBuilder").FirstOrDefault();
                        if (methodInfo != null)
                        {
                            CachedQueryBuilder<T> queryBuilder = new CachedQueryBuilder<T>();
                            queryBuilder.TableName = propInfo.GetValue(_linkerTypes[i]).ToString();
                            queryBuilder.Builder = _linkerTypes[i].InvokeMember("CreateQueryBuilder", BindingFlags.InvokeMethod, null, "", new object[] { _versionDetail }) as T;


                            // This instance keeps the very builder object that goes into the
                            // cache. Only instances built later from the cache get deep copies.
                            AddTable(queryBuilder.TableName, queryBuilder.Builder);

                            //Cache the query builders for faster processing.
                            StoreQueryBuildersInCache(key, queryBuilder);

                            // Builds the comma-separated list of table names for the log line
                            // below.
                            if (i == 0)
                            {
                                linkerTypeText.Append(propInfo.GetValue(_linkerTypes[i]).ToString());
                            }
                            else
                            {
                                linkerTypeText.Append(", " + propInfo.GetValue(_linkerTypes[i]).ToString());
                            }
                        }
                    }
                }
            }

            // Reached only on the reflection path, because a cache hit returns inside the lock
            // before this point.
            if (LogLevel.Allowed(LogLevel.Info))
            {
                DebugWriter.WriteLine("info", "Using Reflection End");
                DebugWriter.WriteLine("esync", string.Format("The tables included for {0} sync are: {1}", _syncEntity, linkerTypeText.ToString()));
            }
        }

        /// <summary>
        /// Used to build the query builders from cached items associated with the given type.
        /// </summary>
        private bool BuiltQueryBuildersFromCache(string key)
        {
            // When caching is off in config, this returns false, so every construction repeats the
            // reflection walk.
            if (CommonConfig.CacheTableQueryBuildersForDatabaseSync())
            {
                lock (_queryBuilderCacheLookUpSyncLock)
                {
                    if (_queryBuilderCacheLookUp.ContainsKey(key))
                    {
                        DebugWriter.WriteLine("info", "Using Cache Start");
                        var querybuilders = _queryBuilderCacheLookUp[key];
                        for (int i = 0; i < querybuilders.Count; i++)
                        {
                            // Each cached builder is deep-cloned, so this instance can change its
                            // builders without touching the cached originals.
                            AddTable(querybuilders[i].TableName, querybuilders[i].GetBuilderCopy());
                        }

                        DebugWriter.WriteLine("info", "Using Cache End");

                        return true;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Stores the given builder in the cache.
        /// </summary>
        private static void StoreQueryBuildersInCache(string key, CachedQueryBuilder<T> builder)
        {
            if (CommonConfig.CacheTableQueryBuildersForDatabaseSync())
            {
                lock (_queryBuilderCacheLookUpSyncLock)
                {
                    if (_queryBuilderCacheLookUp.ContainsKey(key))
                    {
                        _queryBuilderCacheLookUp[key].Add(builder);
                    }
                    else
                    {
                        _queryBuilderCacheLookUp.Add(key, new List<CachedQueryBuilder<T>>() { builder });
                    }
                }
            }
        }

        public void AddTable(string tableName, IQueryBuilder builder)
        {
            // A builder that is not a T is stored as null. Dictionary.Add throws ArgumentException
            // if the table name is already in the lookup.
            _queryBuilderLookUp.Add(tableName, builder as T);
            DebugWriter.WriteLine("esync", string.Format("Lookup maps {0} to {1}", tableName, builder.GetType().Name), 4);
        }

        protected void AddTable(string tableName, T builder)
        {
            _queryBuilderLookUp.Add(tableName, builder);
            DebugWriter.WriteLine("esync", string.Format("Lookup maps {0} to {1}", tableName, builder.GetType().Name), 4);
        }

        protected T GetQueryBuilder(string tableName, bool throwException = true)
        {
            // The name is lower-cased before lookup, but keys are stored exactly as given. So only
            // tables added under a lower-case name can be found; for example, a key "Content" is
            // never matched.
            if (_queryBuilderLookUp.ContainsKey(tableName.ToLower()))
            {
                return _queryBuilderLookUp[tableName.ToLower()];
            }
            else
            {
                // With throwException false, a missing table yields null, so the caller can fall
                // back to a default query.
                if (throwException)
                {
                    string message = string.Format("Table[{0}] cannot be considered for {1} sync as it is not supported by EWS.", tableName, _syncEntity);
                    ConsoleWriter.WriteLine(WriterCategories.Join("dbsync", "error"), message);
                    throw new TableNotHandledForSyncException(message);
                }

                return null;
            }

        }

        /// <summary>
        /// Returns the live dictionary, not a copy. Changes made through it affect later
        /// GetQueryBuilder calls.
        /// </summary>
        public Dictionary<string, T> QueryBuilderLookUp
        {
            get { return _queryBuilderLookUp; }
        }
    }
}
