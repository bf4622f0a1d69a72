/*
 * Reads library items from the database for the layer above it. GetList passes the criteria object
 * a SqlCommand, a map from LibraryProperty values to column names, and the view name, and the
 * criteria builds the query from them. Each row of the first result set becomes a LibraryData
 * through GetLibraryDataFromReader. The single value in the second result set is written back into
 * the criteria's paging information as the total record count. GetAssignedTaxonomyForFolder calls
 * a stored procedure instead and collects one taxonomy id string per row, and each call opens and
 * disposes its own connection.
 */
namespace Jallavik.Cms.BusinessObjects.Core.Content
{
    using System;
    using System.Collections.Generic;
    using System.Data;
    using System.Data.Common;
    using System.Data.SqlClient;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.DataIO;

    /// <summary>
    /// DAL Class
    /// </summary>
    /// <remarks>There should not be any business logic in this class.  It's only responsibility
    /// is to interact with the database.</remarks>
    internal class LibraryManagerDal : BaseBusinessDal
    {

        #region Constructors

        /// <summary>
        /// Hidden default constructor
        /// </summary>
        private LibraryManagerDal()
            : base(null)
        {
        }

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="requestInformation"></param>
        public LibraryManagerDal(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }
        #endregion

        #region Methods

        /// <summary>
        /// Returns a list of data objects
        /// </summary>
        /// <param name="criteria">The criteria to use for the selection</param>
        /// <returns>A record set of data</returns>
        public List<LibraryData> GetList(LibraryCriteria criteria)
        {
            // The list is created before the query, so an empty first result set yields an empty
            // list rather than null.
            List<LibraryData> returnMe = new List<LibraryData>();
            // The map is rebuilt on every call and lets the criteria translate the LibraryProperty
            // values it refers to into column names of cms_LibraryDataView.
            Dictionary<LibraryProperty, String> columnMap = this.GetColumnMap();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // PopulateCommand fills in the command text and parameters against the
                        // named view. The reading below needs two result sets from it: the rows
                        // first, then a count.
                        criteria.PopulateCommand(cmd, columnMap, "cms_LibraryDataView");
                        // The connection is opened only after the command is populated, just
                        // before execution.
                        conn.Open();
                        // CloseConnection closes the connection as soon as the reader is disposed,
                        // ahead of the outer using block disposing it.
                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Each row becomes one LibraryData, kept in the order the query
                                // returned it.
                                returnMe.Add(this.GetLibraryDataFromReader(reader));
                            }
                            // Moves past the item rows to the second result set, whose first
                            // column of its first row is taken as the total record count.
                            reader.NextResult();
                            reader.Read();
                            // The count goes into the caller's criteria object rather than the
                            // return value, so callers read it from criteria.PagingInfo after the
                            // call. For example, a page of 10 rows out of 57 matches returns 10
                            // items and sets TotalRecords to 57.
                            criteria.PagingInfo.TotalRecords = reader.GetInt32(0);
                        }
                    }
                }
            }
            catch
            {
                // throw; rethrows the caught exception with its original stack trace, so callers
                // see the database error unchanged.
                throw;
            }
            return returnMe;
        }

        /// <summary>
        /// Selects the ids taxonomies assigned to a folder. Recursive. This folder and all subfolders are included.
        /// </summary>
        /// <param name="folderId">The folder id</param>
        /// <returns>List of taxonomy ids assigned to a folder</returns>
        public List<string> GetAssignedTaxonomyForFolder(long folderId)
        {
            List<string> returnMe = new List<string>();
            try
            {
                using (SqlConnection conn = new SqlConnection(RequestInformation.ConnectionString))
                {
                    using (SqlCommand cmd = conn.CreateCommand())
                    {
                        // With CommandType.StoredProcedure the command text is the procedure name,
                        // and the parameters below are bound by name.
                        cmd.CommandText = "cms_getallrecursivetaxonomybyfolder";
                        cmd.CommandType = System.Data.CommandType.StoredProcedure;
                        cmd.Parameters.AddWithValue("folderid", folderId);
                        // The language comes from the request rather than from a method parameter,
                        // so it follows the caller's current content language.
                        cmd.Parameters.AddWithValue("languageid", RequestInformation.ContentLanguage);
                        conn.Open();
                        using (DbDataReader reader = cmd.ExecuteReader(CommandBehavior.CloseConnection))
                        {
                            while (reader.Read())
                            {
                                // Ids are returned as strings through ToString on the column
                                // value. Duplicate ids are kept if the procedure returns the same
                                // one more than once.
                                returnMe.Add(reader["taxonomy_child_id"].ToString());
                            }
                        }
                    }
                }
                // A folder with no rows from the procedure yields an empty list.
                return returnMe;
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Parses a DB reader into the appropriate data object
        /// </summary>
        /// <param name="reader">The stream</param>
        /// <returns></returns>
        private LibraryData GetLibraryDataFromReader(DbDataReader reader)
        {
            // Columns are read by name, so the view must expose every column referenced here. A
            // missing column makes the reader's indexer throw.
            LibraryData returnMe = new LibraryData();
            returnMe.ContentId = EkFunctions.ReadDbLong(reader["content_id"]);
            // content_subtype is turned into text and parsed as an int before the enum conversion,
            // so a DBNull value, whose text is empty, makes int.Parse throw a FormatException.
            returnMe.ContentSubType = (EkEnumeration.CMSContentSubtype)Enum.ToObject(typeof(EkEnumeration.CMSContentSubtype), int.Parse(reader["content_subtype"].ToString()));
            returnMe.ContentType = EkFunctions.ReadDbWholeNumber(reader["content_type"]);
            returnMe.DateCreated = EkFunctions.ReadDbDate(reader["date_created"]);
            returnMe.LanguageId = EkFunctions.ReadDbWholeNumber(reader["content_language"]);
            // The display date is built from DateCreated's ToString text using the row's language
            // and the user's time zone, so LanguageId has to be read before this line.
            returnMe.DisplayDateCreated = EkFunctions.FormatDisplayDate(returnMe.DateCreated.ToString(), returnMe.LanguageId, this.RequestInformation.UserTimeZone);
            returnMe.EditorFirstName = EkFunctions.ReadDbString(reader["last_edit_fname"]);
            returnMe.EditorLastName = EkFunctions.ReadDbString(reader["last_edit_lname"]);
            returnMe.FileName = EkFunctions.ReadDbString(reader["filename"]);
            returnMe.FolderName = EkFunctions.ReadDbString(reader["folder_name"]);
            returnMe.Id = EkFunctions.ReadDbLong(reader["lib_id"]);
            returnMe.IsPrivate = EkFunctions.ReadDbBool(reader["private"]);
            // LastEditDate is kept as a string, unlike DateCreated, and its display form is
            // produced from that string in the same way.
            returnMe.LastEditDate = EkFunctions.ReadDbString(reader["last_edit_date"]);
            returnMe.DisplayLastEditDate = EkFunctions.FormatDisplayDate(returnMe.LastEditDate.ToString(), returnMe.LanguageId, this.RequestInformation.UserTimeZone);
            // MetaData and StagingFileName are not read from the row and get fixed values.
            returnMe.MetaData = null;
            returnMe.OriginalLibraryId = EkFunctions.ReadDbLong(reader["parent_lib_id"]);
            returnMe.ParentId = EkFunctions.ReadDbLong(reader["parent_id"]);
            returnMe.Relative = EkFunctions.ReadDbWholeNumber(reader["make_relative"]);
            returnMe.StagingFileName = "";
            returnMe.Teaser = EkFunctions.ReadDbString(reader["content_teaser"]);
            returnMe.Title = EkFunctions.ReadDbString(reader["lib_title"]);
            // libtype_id is read twice, once cast to LibraryType and once as the raw number in
            // TypeId, so both reflect the same column.
            returnMe.LibraryType = (LibraryType)(EkFunctions.ReadDbWholeNumber(reader["libtype_id"]));
            returnMe.TypeId = EkFunctions.ReadDbWholeNumber(reader["libtype_id"]);
            returnMe.Type = EkFunctions.ReadDbString(reader["lib_type"]);
            returnMe.UserId = EkFunctions.ReadDbLong(reader["user_id"]);
            // content_html uses ToString directly instead of a helper, so a DBNull value becomes
            // an empty string.
            returnMe.Html = reader["content_html"].ToString();
            returnMe.Searchable = EkFunctions.ReadDbBool(reader["searchable"]);
            return returnMe;
        }

        /// <summary>
        /// Defines how the original data object properties correleate to database columns
        /// </summary>
        /// <returns></returns>
        private Dictionary<LibraryProperty, String> GetColumnMap()
        {
            // lock_content_link is mapped here for the criteria but is not read back by
            // GetLibraryDataFromReader. Keys must stay unique, because a duplicate key in this
            // initializer throws ArgumentException when the map is built.
            return new Dictionary<LibraryProperty, String>()
            {
                {LibraryProperty.ContentType, "content_type"},
                {LibraryProperty.DateCreated, "date_created"},
                {LibraryProperty.Id, "lib_id"},
                {LibraryProperty.LastEditDate, "last_edit_date"},
                {LibraryProperty.TypeId, "libtype_id"},
                {LibraryProperty.UserId, "user_id"},
                {LibraryProperty.ContentId, "content_id"},
                {LibraryProperty.ParentId, "parent_id"},
                {LibraryProperty.LanguageId, "content_language"},
                {LibraryProperty.Searchable, "searchable"},
                {LibraryProperty.Type, "lib_type"},
                {LibraryProperty.Title, "lib_title"},
                {LibraryProperty.FileName, "filename"},
                {LibraryProperty.EditorFirstName, "last_edit_fname"},
                {LibraryProperty.EditorLastName, "last_edit_lname"},
                {LibraryProperty.LockContentLink, "lock_content_link"},
                {LibraryProperty.OriginalLibraryId, "parent_lib_id"},
                {LibraryProperty.ContentSubType, "content_subtype"},
                {LibraryProperty.Relative, "make_relative"},
                {LibraryProperty.FolderName, "folder_name"},
                {LibraryProperty.IsPrivate, "private"},
                {LibraryProperty.Teaser, "content_teaser"},
                {LibraryProperty.Html, "content_html"}
            };
        }
        #endregion
    }
}
