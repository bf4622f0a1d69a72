/*
 * Shared base for the data-access classes. It exposes the request information (connection string,
 * user, languages) that subclasses build every query from. Quicklink requests go to an EkContentRW
 * that is created on first use and kept for the life of the instance. XML helpers round-trip
 * objects through XmlSerializer, and two methods query profile visibility and taxonomy ownership
 * directly. BeginTransaction returns a CmsTransactionManager that the caller must commit or roll
 * back and then dispose.
 */
#region Using Directives

using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using System.Xml.Serialization;
using System.Data.Common;
using System.IO;
using System.Data.SqlClient;
using System;

#endregion Using Directives

namespace Jallavik.Cms.DataIO
{
    public class BaseBusinessDal: EkDataAccess
    {
        /// <summary>
        /// Created lazily by Content and reused afterwards.
        /// </summary>
        EkContentRW _content = null;

        public BaseBusinessDal(EkRequestInformation requestInformation) : base(requestInformation) { } 

        /// <summary>
        /// Reads and writes the m_objRI field, so this property and any code using m_objRI share
        /// one request object.
        /// </summary>
        protected EkRequestInformation RequestInformation
        {
            get { return this.m_objRI; }            
            set { this.m_objRI = value; }
        }

        private EkContentRW Content
        {
            get
            {
                // Built only on first access, so a DAL that never builds quicklinks never
                // constructs an EkContentRW.
                if (this._content == null)
                {
                    this._content = new EkContentRW(this.m_objRI);
                }
                return this._content;
            }
        }

        internal CmsTransactionManager BeginTransaction()
        {
            // The returned manager already holds an open connection and an active transaction.
            return Jallavik.Cms.DataIO.CmsTransactionManager.BeginTransaction(this.RequestInformation);
        }

        protected string GetQuicklink(string link, long contentId, Int32 contentLanguage, Int32 contentType, String host, bool isPrivate)
        {
            // Empty strings fill the staging domain, production domain and alias arguments.
            return this.Content.GetQuicklink(link, contentId, contentLanguage, contentType, host, "", "", isPrivate, string.Empty);
        }

        protected string GetQuicklink(string link, long contentId, Int32 contentLanguage, Int32 contentType, String host, bool isPrivate, string productionDomain, string stagingDomain)
        {
            // The callee takes the staging domain before the production domain, which is the
            // reverse of this method's own parameter order.
            return this.Content.GetQuicklink(link, contentId, contentLanguage, contentType, host, stagingDomain, productionDomain, isPrivate, string.Empty);
        }

        protected string GetQuicklink(string filename, long contentId, Int32 languageId, Int32 contentType, String hostUrl, bool isPrivate, string productionHostDomainName, string stagingHostDomainName, string contentAlias)
        {
            return this.Content.GetQuicklink(filename, contentId, languageId, contentType, hostUrl, stagingHostDomainName, productionHostDomainName, isPrivate, contentAlias);
        }

        protected T Deserialize<T>(string xml)
        {
            var ser = new XmlSerializer(typeof(T));
            var obj = default(T);
            using (var reader = new StringReader(xml))
            {
                // XmlSerializer throws InvalidOperationException when the XML does not fit type T.
                obj = (T)ser.Deserialize(reader);
            }
            return obj;
        }

        protected string Serialize<T>(T obj)
        {
            var ser = new XmlSerializer(typeof(T));
            var xml = string.Empty;
            using (var writer = new StringWriter())
            {
                ser.Serialize(writer, obj);
                xml = writer.ToString();
            }
            return xml;
        }

        public bool CanViewUserProfile(long userId, long viewerId)
        {
            try
            {
                // Viewing your own profile is always allowed and skips the database call.
                if (userId == viewerId)
                {
                    return true;
                }

                var retVal = false;
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        // The SQL function's scalar result is converted to a bool by ReadDbBool.
                        command.CommandText = "select dbo.cms_CanViewActivityList(@userId, @viewerId)";
                        command.CommandType = System.Data.CommandType.Text;
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("userId", userId, System.Data.DbType.Int64, 8));
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("viewerId", viewerId, System.Data.DbType.Int64, 8));
                        connection.Open();
                        retVal = EkFunctions.ReadDbBool(command.ExecuteScalar());
                    }
                }

                return retVal;
            }
            catch (SqlException ex)
            {
                // Only a SqlException is logged before it is rethrown. Other exceptions pass
                // through unlogged.
                EkException.LogException(ex);
                throw;
            }
        }

        public long GetUserTaxonomyOwner(long taxonomyId)
        {
            Log.WriteStartMethod();
            long userId = 0;
            try
            {
                using (var connection = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = "cms_GetUserTaxonomyOwner";
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.Parameters.Add(Jallavik.Cms.SqlDbParameter.SqlInParameter("taxonomyId", taxonomyId, System.Data.DbType.Int64, 8));
                        connection.Open();
                        userId = Jallavik.Cms.Common.EkFunctions.ReadDbLong(command.ExecuteScalar());
                    }
                }
            }
            finally
            {
                // This runs in finally, so the end marker is logged even when the query throws.
                Log.WriteEndMethod();
            }
            return userId;
        }
    }
}
