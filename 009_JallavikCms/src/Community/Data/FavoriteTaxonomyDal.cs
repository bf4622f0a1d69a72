/*
 * Creates, updates and deletes taxonomy entries for favorites through three stored procedures.
 * Each call opens its own SQL connection from the request's connection string. Add and Update take
 * the same kind of data object and return it, and Add also writes the new id back into it. Delete
 * takes only an id. The request information supplies the connection and language for every call,
 * Add also takes the user from it, and all three send the local machine's host name as the site
 * address.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Linq;
using System.Linq.Expressions;
using System.Net;
using Jallavik.Cms.Common;
using Jallavik.Cms.DataIO;

namespace Jallavik.Cms.Community.Data
{
    /// <summary>
    /// Handles data access for favorites
    /// </summary>
    /// <seealso cref="BaseBusinessDal"/>
    internal class FavoriteTaxonomyDal : BaseBusinessDal
    {
        /// <summary>
        /// This class is not used, but must be hidden to mask other applictions from overriding the behavior
        /// </summary>
        private FavoriteTaxonomyDal()
            : base(null)
        {
        }
        /// <summary>
        /// For interally overridden behavior.
        /// Creates instance of FavoriteTaxonomyDal
        /// </summary>
        /// <param name="requestInformation">object that stores the jallavik request information</param>
        public FavoriteTaxonomyDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        /// <summary>
        /// Adds a new taxonomy
        /// </summary>
        /// <param name="favoriteFolderData">favorite data</param>
        public FavoriteTaxonomyData Add(FavoriteTaxonomyData favoriteFolderData)
        {
            // Starts as the caller's Id because dirid is an in-out parameter; if the procedure
            // hands back nothing that parses, the object keeps this value.
            long taxonomyId = favoriteFolderData.Id;
            int contentLanguageId = -1;

            try
            {
                // A positive request language wins; otherwise the default content language is
                // used, so with ContentLanguage 0 and DefaultContentLanguage 5 the taxonomy is
                // created in language 5.
                if (RequestInformation.ContentLanguage > 0)
                {
                    contentLanguageId = RequestInformation.ContentLanguage;
                }
                else
                {
                    contentLanguageId = RequestInformation.DefaultContentLanguage;
                }

                //the sproc for some reason only allows the UI to create parent folders.  
                //to allow the API to do it too, we are changing the TaxonomyAPI implementation to match the TaxonomySpoke2Node.aspx.cs implementation,
                //which does not have the constraint.
                //also trimming whitespace off the ends of the taxonomy names & descriptions and handling other minor clean-up

                favoriteFolderData.Name = favoriteFolderData.Name.Trim();

                using (SqlConnection conn = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.CommandText = "cms_createtaxonomy";
                        // Parameter sizes come from the value lengths, so Name (trimmed above) and
                        // Description must not be null; a null Description throws here, before the
                        // connection opens.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirname", favoriteFolderData.Name, DbType.String, favoriteFolderData.Name.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirdesc", favoriteFolderData.Description, DbType.String, favoriteFolderData.Description.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirparentid", favoriteFolderData.ParentId, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("languageid", contentLanguageId, DbType.Int32));
                        // dirtype is fixed at 1, as taxonomytype is in Update; template, community
                        // folder, group, image and category are fixed defaults, so only name,
                        // description, parent and language vary per call.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("dirtype", 1, DbType.Int32));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate", true, DbType.Boolean));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", 0, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("communityfolder", 0, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("cmsgroupid", 0, DbType.Int64));
                        // The creating user is the request's UserId, not a field of the favorite
                        // data.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("userid", this.RequestInformation.UserId, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl", string.Empty, DbType.String));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl", string.Empty, DbType.String));
                        // The host name of the machine running this code is sent as siteAddress
                        // with a size of 1000; Update and Delete send the same value.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("visible", true, DbType.Boolean));
                        // In-out with size 8 for an Int64: the caller's Id goes in, and the
                        // procedure's id comes back in the same parameter.
                        cmd.Parameters.Add(SqlDbParameter.SqlInOutParameter("dirid", taxonomyId, DbType.Int64, 8));

                        // The connection opens only after every parameter is built, and the using
                        // blocks close it even when ExecuteNonQuery throws.
                        conn.Open();
                        cmd.ExecuteNonQuery();

                        // The returned value is parsed through its string form; a DBNull gives an
                        // empty string, TryParse fails, and Id is left as it was.
                        if (long.TryParse(cmd.Parameters["dirid"].Value.ToString(), out taxonomyId))
                        {
                            favoriteFolderData.Id = taxonomyId;
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            // Returns the same object that was passed in, with Name trimmed and, when parsing
            // succeeded, Id set to the procedure's id.
            return favoriteFolderData;
        }
        /// <summary>
        /// Updates a taxonomy
        /// </summary>
        /// <param name="favoriteFolderData">favorite data</param>
        /// <returns>FavoriteTaxonomyData</returns>
        public FavoriteTaxonomyData Update(FavoriteTaxonomyData favoriteFolderData)
        {
            try
            {
                //trimming whitespace off the ends of the taxonomy names & descriptions and handling other minor clean-up

                favoriteFolderData.Name = favoriteFolderData.Name.Trim();

                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        // Updates by favoriteFolderData.Id; unlike Add, the request's
                        // ContentLanguage is passed as is with no fallback to the default
                        // language, so a request with ContentLanguage 0 sends 0.
                        cmd.CommandText = "cms_updatetaxonomy";
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", favoriteFolderData.Id, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", RequestInformation.ContentLanguage, DbType.Int32));
                        // As in Add, Name and Description must not be null because their lengths
                        // set the parameter sizes.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyname", favoriteFolderData.Name, DbType.String, favoriteFolderData.Name.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomytype", 1, DbType.Int32));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomydescription", favoriteFolderData.Description, DbType.String, favoriteFolderData.Description.Length));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyparentid", favoriteFolderData.ParentId, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("inherittemplate", true, DbType.Boolean));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("templateid", 0, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("imageurl", string.Empty, DbType.String));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("categoryurl", string.Empty, DbType.String));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("visible", true, DbType.Boolean));

                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }

                // The caller's object comes back with only Name changed by the trim; nothing is
                // read back from the procedure.
                return favoriteFolderData;
            }
            catch
            {
                throw;
            }
        }
        /// <summary>
        /// Deletes a taxonomy
        /// </summary>
        /// <param name="id">id of folder to delete</param>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        cmd.CommandType = CommandType.StoredProcedure;
                        cmd.CommandText = "cms_deletetaxonomy";
                        // Removes the taxonomy by id in the request's ContentLanguage; the method
                        // returns nothing, and any database error reaches the caller.
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomyid", id, DbType.Int64));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("taxonomylanguageid", RequestInformation.ContentLanguage, DbType.Int32));
                        cmd.Parameters.Add(SqlDbParameter.SqlInParameter("siteAddress", Dns.GetHostName(), DbType.String, 1000));
                        conn.Open();
                        cmd.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                throw;
            }
        }
    }
}
