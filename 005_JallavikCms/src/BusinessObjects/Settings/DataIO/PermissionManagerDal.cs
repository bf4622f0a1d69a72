/*
 * Reads and deletes user permission records in SQL Server and turns each result row into a
 * UserPermissionData object. GetList lets a PermissionCriteria build the query against
 * "permissions_tbl" from a map of PermissionProperty values to column names. It then reads the
 * permission rows and stores the total count on the criteria's paging info. The content and folder
 * lookups call one shared stored procedure and differ only in the item id and request type they
 * send. Every read path maps rows through GetUserPermissionDataFromReader, and each call opens and
 * disposes its own connection, so calls share no state beyond the request information given at
 * construction.
 */
namespace Jallavik.Cms.BusinessObjects.Settings.DataIO
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.DataIO;
    using Jallavik.Cms.Settings;

    /// <summary>
    /// Permission Manager Data Access Layer
    /// </summary>
    internal class PermissionManagerDal : BaseBusinessDal
    {
        private const string permissionsProc = "cms_GetPermissions";

        /// <summary>
        /// PermissionManagerDal is not meant to be instantiated without parameters.
        /// </summary>
        private PermissionManagerDal() : base(null) { }

        /// <summary>
        /// Initializes a new instance of the PermissionManagerDal class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation data object reference</param>
        public PermissionManagerDal(EkRequestInformation requestInformation) : base(requestInformation) { }

        /// <summary>
        /// Returns a List of UserPermissionData objects
        /// </summary>
        /// <param name="criteria">An instance PermissionCriteria</param>
        /// <returns>A list of UserPermissionData objects</returns>
        public List<UserPermissionData> GetList(PermissionCriteria criteria)
        {
            // Stays empty, not null, when the query returns no permission rows.
            List<UserPermissionData> returnList = new List<UserPermissionData>();
            // The criteria needs this map to turn PermissionProperty values into column names when
            // it builds the command text.
            Dictionary<PermissionProperty, string> columnMap = this.GetColumnMap();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        // The read loop below expects the command built here to return the
                        // permission rows first and then a second result set holding the total
                        // record count.
                        criteria.PopulateCommand(command, columnMap, "permissions_tbl");
                        connection.Open();

                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // on top of the outer using block.
                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                returnList.Add(this.GetUserPermissionDataFromReader(reader));
                            }

                            // The count sits in the second result set, in the first column of its
                            // first row, and is written onto the caller's criteria object, so
                            // callers get the total by reading PagingInfo after the call; if that
                            // result set has no row, GetInt32 throws because there is no current
                            // row.
                            reader.NextResult();
                            reader.Read();
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // A bare throw rethrows the original exception with its stack trace unchanged, so
                // callers see the underlying SqlException.
                throw;
            }

            return returnList;
        }

        /// <summary>
        /// Gets the specified user's permission settings for the specified content.
        /// </summary>
        /// <param name="userid">User id</param>
        /// <param name="contentid">Content id the user is requesting permissions for</param>
        /// <param name="languageId">Language associated with the requested content's permissions</param>
        /// <returns>User content permissions</returns>
        public UserPermissionData GetUserPermissionForContent(long userid, long contentid, int languageId)
        {
            // If the procedure returns no rows, this default-constructed object is returned
            // instead of null.
            UserPermissionData permissions = new UserPermissionData();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@itemid", contentid, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@userid", userid, DbType.Int64, 8));
                        // "content" marks the request as a content lookup; the folder method sends
                        // "folder" to the same procedure.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@requesttype", "content", DbType.String, 20));
                        // Passes true as a Boolean so the procedure is asked to include user-group
                        // data.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@getusergroup", 1, DbType.Boolean, 1));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@itemlanguage", languageId, DbType.Int32, 4));
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.CommandText = PermissionManagerDal.permissionsProc;

                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            // Each row replaces the previous result, so if several rows come back
                            // only the last one is returned; with three rows, only the third is
                            // kept.
                            while (reader.Read())
                            {
                                permissions = this.GetUserPermissionDataFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return permissions;
        }

        /// <summary>
        /// Gets the specified user's permission settings for the specified folder.
        /// </summary>
        /// <param name="userid">User id</param>
        /// <param name="folderid">Folder id the user is requesting permissions for</param>
        /// <param name="languageId">Language associated with the requested content's permissions</param>
        /// <returns>User content permissions</returns>
        public UserPermissionData GetUserPermissionForFolder(long userid, long folderid, int languageId)
        {
            // Follows the same rules as the content lookup: a default object when no rows come
            // back, and the last row when there are several.
            UserPermissionData permissions = new UserPermissionData();

            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@itemid", folderid, DbType.Int64, 8));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@userid", userid, DbType.Int64, 8));
                        // Only this value and the folder id passed as @itemid set this call apart
                        // from the content lookup.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@requesttype", "folder", DbType.String, 20));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@getusergroup", 1, DbType.Boolean, 1));
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("@itemlanguage", languageId, DbType.Int32, 4));
                        command.CommandType = System.Data.CommandType.StoredProcedure;
                        command.CommandText = PermissionManagerDal.permissionsProc;

                        connection.Open();

                        using (DbDataReader reader = command.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                permissions = this.GetUserPermissionDataFromReader(reader);
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return permissions;
        }

        /// <summary>
        /// Deletes a user's permissions from the database.
        /// </summary>
        /// <param name="id">PermissionID of the user permissions to be deleted</param>
        public void Delete(long id)
        {
            try
            {
                using (SqlConnection connection = new SqlConnection(this.RequestInformation.ConnectionString))
                {
                    using (SqlCommand command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.StoredProcedure;
                        command.CommandText = "cms_DeletePermission";
                        // The parameter is named "id" with no leading @, unlike the parameters in
                        // the lookup methods.
                        command.Parameters.Add(SqlDbParameter.SqlInParameter("id", id, System.Data.DbType.Int64, 8));

                        connection.Open();
                        // The affected-row count is ignored, so deleting an id that does not exist
                        // returns normally.
                        command.ExecuteNonQuery();
                    }
                }
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Populates the UserPermissionData required fields from the data reader.
        /// </summary>
        /// <param name="reader">Database data reader.</param>
        /// <returns>An instance of UserPermissionData with certain properties populated.</returns>
        private UserPermissionData GetUserPermissionDataFromReader(DbDataReader reader)
        {
            // Every column named here must be present in the result set, or the name indexer
            // throws; the EkFunctions helpers convert the raw values, including database nulls,
            // into long and bool.
            UserPermissionData returnValue = new UserPermissionData
            { 
                FolderId = EkFunctions.ReadDbLong(reader["folder_id"]),
                ContentId = EkFunctions.ReadDbLong(reader["content_id"]),
                UserId = EkFunctions.ReadDbLong(reader["user_id"]),
                GroupId = EkFunctions.ReadDbLong(reader["usergroup_id"]),
                IsReadOnly = EkFunctions.ReadDbBool(reader["read_only_pvlg"]),
                CanAdd = EkFunctions.ReadDbBool(reader["add_pvlg"]),
                CanEdit = EkFunctions.ReadDbBool(reader["edit_pvlg"]),
                CanDelete = EkFunctions.ReadDbBool(reader["delete_pvlg"]),
                CanRestore = EkFunctions.ReadDbBool(reader["restore_pvlg"]),
                IsReadOnlyLib = EkFunctions.ReadDbBool(reader["lib_read_only"]),
                CanAddToImageLib = EkFunctions.ReadDbBool(reader["add_lib_image"]),
                CanAddToFileLib = EkFunctions.ReadDbBool(reader["add_lib_file"]),
                CanAddToHyperlinkLib = EkFunctions.ReadDbBool(reader["add_lib_hyper"]),
                CanAddFolders = EkFunctions.ReadDbBool(reader["add_folders"]),
                CanEditFolders = EkFunctions.ReadDbBool(reader["edit_folders"]),
                CanDeleteFolders = EkFunctions.ReadDbBool(reader["delete_folders"]),
                CanEditProperties = EkFunctions.ReadDbBool(reader["edit_properties"]),
                CanEditApprovals = EkFunctions.ReadDbBool(reader["edit_approvals"]),
                CanEditQLinks = EkFunctions.ReadDbBool(reader["edit_qlinks"]),
                CanTraverseFolders = EkFunctions.ReadDbBool(reader["transverse_folder"])
            };

            // The permission id and the library-overwrite flag, read from column extra1_pvlg, are
            // assigned after the object initializer.
            returnValue.Id = EkFunctions.ReadDbLong(reader["permission_id"]);
            returnValue.CanOverwriteLib = EkFunctions.ReadDbBool(reader["extra1_pvlg"]);

            return returnValue;
        }

        /// <summary>
        /// Generates a new Dictionary object with PermissionProperty enum values as keys and sql column names as values.
        /// </summary>
        /// <returns>A dictionary of column names and enum values.</returns>
        private Dictionary<PermissionProperty, string> GetColumnMap()
        {
            // A new dictionary is built on each call, so a caller can change its copy without
            // affecting others. Most values match the column names read in
            // GetUserPermissionDataFromReader. LanguageId maps to content_language, which the
            // criteria can query but the reader never reads back.
            Dictionary<PermissionProperty, string> retVal = new Dictionary<PermissionProperty, string>
                {
                    { PermissionProperty.Add, "add_pvlg" },
                    { PermissionProperty.Delete, "delete_pvlg" },
                    { PermissionProperty.Edit, "edit_pvlg" },
                    { PermissionProperty.ContentId, "content_id" },
                    { PermissionProperty.FolderId, "folder_id" },
                    { PermissionProperty.IsReadOnly, "read_only_pvlg" },
                    { PermissionProperty.GroupId, "usergroup_id" },
                    { PermissionProperty.UserId, "user_id" },
                    { PermissionProperty.Id, "permission_id" },
                    { PermissionProperty.LanguageId, "content_language"},
                    { PermissionProperty.CanRestore, "restore_pvlg" },
                    { PermissionProperty.IsReadOnlyLib, "lib_read_only" },
                    { PermissionProperty.CanAddToImageLib, "add_lib_image" },
                    { PermissionProperty.CanAddToFileLib, "add_lib_file" },
                    { PermissionProperty.CanAddToHyperlinkLib, "add_lib_hyper" },
                    { PermissionProperty.CanAddFolders, "add_folders" },
                    { PermissionProperty.CanEditFolders, "edit_folders" },
                    { PermissionProperty.CanDeleteFolders, "delete_folders" },
                    { PermissionProperty.CanEditProperties, "edit_properties" },
                    { PermissionProperty.CanEditApprovals, "edit_approvals" },
                    { PermissionProperty.CanEditQLinks, "edit_qlinks" },
                    { PermissionProperty.CanTraverseFolders, "transverse_folder" },
                    { PermissionProperty.CanOverwriteLib, "extra1_pvlg" }
                };

            return retVal;
        }
    }
}
