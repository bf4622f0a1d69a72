/*
 * Stores folder records for a user's friends as taxonomy entries through three stored procedures:
 * create, update and delete. Every method opens its own connection from the connection string in
 * the shared RequestInformation, runs one command and disposes it before returning. The language
 * and user id also come from RequestInformation, and the local machine's host name goes to each
 * procedure as siteAddress. Only Add returns data: the new folder id read back from an in-out
 * parameter.
 */
using System.Data;
using System.Data.SqlClient;
using System.Net;

using Jallavik.Cms.BusinessObjects.Community;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Community
{
    public class FriendsTaxonomyDal : BaseBusinessDal
    {
        /// <summary>
        /// Passes null request information to the base, so any member that reads RequestInformation
        /// depends on what the base does with that null.
        /// </summary>
        private FriendsTaxonomyDal() : base(null)
        {
        }

        /// <summary>
        /// The request information given here supplies the connection string, the language and the
        /// user id for every call.
        /// </summary>
        public FriendsTaxonomyDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Returns the id the procedure writes into the dirid in-out parameter. If that value does
        /// not parse as a long, TryParse sets the result to 0.
        /// </summary>
        public long Add(FriendTaxonomyData friendFolderData)
        {
            long folderId = friendFolderData.Id;
            // A positive ContentLanguage is used as is; 0 or a negative value falls back to
            // DefaultContentLanguage. For example, ContentLanguage 0 with default 1033 sends 1033.
            int langId = -1;
            try
            {
                if (RequestInformation.ContentLanguage > 0)
                {
                    langId = RequestInformation.ContentLanguage;
                }
                else
                {
                    langId = RequestInformation.DefaultContentLanguage;
                }

                // Trims the caller's object in place, before the parameters are built, so the size
                // passed for dirname matches the trimmed text: " Pals " becomes "Pals" with size
                // 4. A null Name or Description throws a NullReferenceException here or at the
                // Length reads below.
                friendFolderData.Name = friendFolderData.Name.Trim();

                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "cms_createtaxonomy";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirname", friendFolderData.Name, DbType.String, friendFolderData.Name.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirdesc", friendFolderData.Description, DbType.String, friendFolderData.Description.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirparentid", friendFolderData.ParentId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", langId, DbType.Int32, 4));
                    // dirtype, inherittemplate, templateid, imageurl, categoryurl and visible are
                    // fixed values; nothing from friendFolderData changes them.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirtype", 1, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate", 1, DbType.Boolean, 1));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", 0, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("communityfolder", null, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", RequestInformation.UserId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl", "", DbType.String, 0));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl", "", DbType.String, 0));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("visible", 1, DbType.Boolean, 1));
                    // The incoming Id goes in as the starting value, and the procedure's output
                    // replaces it after the call.
                    cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("dirid", folderId, DbType.Int64, 8));
                    conn.Open();
                    cmd.ExecuteNonQuery();

                    // The output value is read only after ExecuteNonQuery has returned.
                    long.TryParse(cmd.Parameters["dirid"].Value.ToString(), out folderId);
                }
            }
            catch
            {
                throw;
            }

            return folderId;
        }

        /// <summary>
        /// Sends the same fixed type, template, url and visibility values as Add, keyed by the
        /// object's Id. Like Add, it trims Name in the caller's object first.
        /// </summary>
        public void Update(FriendTaxonomyData friendFolderId)
        {
            try
            {
                friendFolderId.Name = friendFolderId.Name.Trim();

                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "cms_updatetaxonomy";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", friendFolderId.Id, DbType.Int64, 8));
                    // Unlike Add, this passes ContentLanguage as it stands, with no fallback to
                    // the default language when it is 0 or negative.
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", RequestInformation.ContentLanguage, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyname", friendFolderId.Name, DbType.String, friendFolderId.Name.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomytype", 1, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomydescription", friendFolderId.Description, DbType.String, friendFolderId.Description.Length));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyparentid", friendFolderId.ParentId, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate", 1, DbType.Boolean, 1));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", 0, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl", "", DbType.String, 0));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl", "", DbType.String, 0));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("visible", 1, DbType.Boolean, 1));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Removes the entry with this id for the current ContentLanguage, again with no fallback
        /// to the default language.
        /// </summary>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                using (SqlCommand cmd = conn.CreateCommand())
                {
                    cmd.CommandText = "cms_deletetaxonomy";
                    cmd.CommandType = CommandType.StoredProcedure;
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", id, DbType.Int64, 8));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", RequestInformation.ContentLanguage, DbType.Int32, 4));
                    cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                    conn.Open();
                    cmd.ExecuteNonQuery();
                }
            }
            catch
            {
                throw;
            }
        }
    }
}
