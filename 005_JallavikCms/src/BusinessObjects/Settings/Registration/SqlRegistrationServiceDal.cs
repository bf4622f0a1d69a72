/*
 * Stores and looks up file registrations, each pairing a file id with a file path, through two
 * stored procedures, with a cache in front keyed by a URN built from the ek_appName setting and
 * the lower-cased file id. Add skips the database when the cache already holds an entry for that
 * id. GetItem answers from the cache when it can, otherwise reads the database and caches what it
 * got. The cache manager and the request information are each fetched from ObjectFactory on first
 * use, unless request information is assigned first.
 */
using Jallavik.Cms.DataIO;
using System;
using System.Data;
using System.Data.SqlClient;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Caching;

namespace Jallavik.Cms.BusinessObjects.Settings.Registration
{
    /// <summary>
    /// SqlRegistrationServiceDal provides an implementation of
    /// IRegistrationServiceDal that reads/writes to the database
    /// server.
    /// </summary>
    public class SqlRegistrationServiceDal : IRegistrationServiceDal
    {
        // stored procedures

        // used by:
        //  Add
        private const string Sproc_addItem = "cms_FileRegistration_add";
        // used by:
        //  GetItem
        private const string Sproc_getItem = "cms_FileRegistration_getItem";

        // Data members
        private EkRequestInformation _requestInformation;
        private ICacheManager _cacheManager;
        private ICacheManager CacheService
        {
            get
            {
                // The ?? assignment fetches the cache manager once and keeps it for later calls.
                return _cacheManager = _cacheManager ?? ObjectFactory.GetCacheManager();
            }
        }
        
        // ctor
        public SqlRegistrationServiceDal()
        {

        }


        // Helpers

        /// <summary>
        /// Returns the Uri for the cached object
        /// </summary>
        /// <param name="FileID"></param>
        /// <returns></returns>
        private Uri getCacheName(string FileID)
        {
            // Any exception while building the URI, such as a UriFormatException from an unusable
            // app name or file id, is swallowed and turned into a null result.
            try
            {
                // Example: ek_appName "site" and FileID "AbC" give
                // urn:Jallavik:site:SqlRegistrationServiceDalItems:abc.
                Uri cacheURI = new Uri("urn:Jallavik:" + System.Web.Configuration.WebConfigurationManager.AppSettings["ek_appName"] + ":SqlRegistrationServiceDalItems:" + FileID.ToLower());
                return cacheURI;
            }
            catch (Exception)
            {
                return null;
            }
        }

        // Add
        public void Add(RegistrationData data)
        {
            // A null object and a null or empty FileId are both rejected with the same
            // ArgumentNullException, before any cache or database access.
            if (data == null || string.IsNullOrEmpty(data.FileId))
            {
                throw new ArgumentNullException();
            }
            string cacheName = getCacheName(data.FileId).AbsoluteUri;
            // If the cache already holds a RegistrationData under this key, put there by an
            // earlier Add or GetItem, the method returns without calling the stored procedure; ids
            // differing only in case share one key and count as the same file.
            if (!(string.IsNullOrEmpty(cacheName)) && (CacheService.Get(cacheName) is RegistrationData))
            {
                return;
            }
            using (SqlConnection c = new SqlConnection(ConnectionString))
            {
                c.Open();
                using (SqlCommand cmd = new SqlCommand(Sproc_addItem, c))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(
                       new SqlParameter("@FileId", SqlDbType.NVarChar, 500)
                   ).Value = data.FileId;
                    cmd.Parameters.Add(
                        new SqlParameter("@FilePath", SqlDbType.NVarChar, 2000)
                    ).Value = data.FilePath;

                    cmd.ExecuteNonQuery();

                }
            }
            if (!string.IsNullOrEmpty(cacheName))
            {
                // Caches a copy of the caller's instance, so later changes to data do not show up in the cache.
                // GetItem hands out copies for the same reason.
                CacheService.Put(cacheName, new RegistrationData
                {
                    FileId = data.FileId,
                    FilePath = data.FilePath
                });
            }

        }


        // GetItem
        public RegistrationData
            GetItem(string fileId)
        {
            // Same guard as Add: a null or empty id throws before the cache is consulted.
            if (string.IsNullOrEmpty(fileId))
            { 
                throw new ArgumentNullException(); 
            }
            
            RegistrationData data = null;
            // Because the key lower-cases the id, "AbC" and "abc" hit the same cache entry, while
            // the stored procedure still receives fileId exactly as passed.
            string cacheName = getCacheName(fileId).AbsoluteUri;
            if (!(string.IsNullOrEmpty(cacheName))) {
                data = CacheService.Get(cacheName) as RegistrationData;
                if (data != null)
                {
                    return new RegistrationData
                    {
                        FileId = data.FileId,
                        FilePath = data.FilePath
                    };
                }
            }
            using (SqlConnection c = new SqlConnection(ConnectionString))
            {
                c.Open();
                using (SqlCommand cmd = new SqlCommand(Sproc_getItem, c))
                {
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(
                       new SqlParameter("@FileId", SqlDbType.NVarChar, 500)
                   ).Value = fileId;
                    
                    using (IDataReader r = cmd.ExecuteReader())
                    {
                        // Only the first row is read; when the procedure returns no rows, data
                        // stays null and null is returned.
                        if (r.Read())
                        {
                            data = new RegistrationData();
                            data.FileId = EkFunctions.ReadDbString(r["FileId"]);
                            data.FilePath = EkFunctions.ReadDbString(r["FilePath"]);
                        }
                    }
                }
            }
            if (!string.IsNullOrEmpty(cacheName))
            {
                CacheService.Put(cacheName, data);
            }
            return data;
        }

        public EkRequestInformation RequestInformation
        {
            // The getter fills the field from the request information provider the first time it
            // is read, so a value set beforehand takes the place of that lookup.
            get { return _requestInformation ?? (_requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation()); }
            set { _requestInformation = value; }
        }
        private string ConnectionString
        {
            // Read for each new connection, so Add and GetItem use whatever RequestInformation
            // holds at that moment.
            get { return RequestInformation.ConnectionString; }
        }
    }
}
