/*
 * Static helpers for the DAV layer. Three readers turn the current IDataReader row into a
 * FolderItem for content, a folder or a lock, filling in missing dates and setting the ItemType.
 * Request and path tests decide whether a request is a DAV call or targets an asset or
 * private-asset file, and two string routines escape text. The path tests match lowercase Windows
 * path fragments, which the HttpContext overloads produce before delegating.
 */
namespace Jallavik.ASM.BrameRia {
	using System;
	using System.Globalization;
	using System.Data;
	using System.Data.SqlClient;
	using System.IO;
    using System.Web;
    using System.Collections.Generic;
    using EkDavProtocol = Jallavik.ASM.EkDavProtocol;

	public class Utilities {

        #region Stored Procedure Names
        public static string SPGetFolders = "get_foldernames";
        public static string SPGetFolderNamesForPath = "get_foldernamesforpath";
        public static string SPGetContentForFolderPath = "get_foldercontent";
        public static string SPGetContentForFolderId = "get_foldercontentforid";
        public static string SPGetParentFolderInfo = "get_parentfolderinfo";
        public static string SPAuthenticateInfo = "get_authenticateinfo";
        public static string SPGetLocksForId = "get_locksforid";
        #endregion

		/// <summary>
		/// Null date_created or last_edit_date values fall back to the current UTC time.
		/// </summary>
		public static FolderItem CopyContentDataFromReader(IDataReader dataReader, string fileName) {
			FolderItem  newFileItem = new FolderItem();
            if (!Convert.IsDBNull(dataReader["date_created"])) {
                newFileItem.DateCreated = (DateTime)dataReader["date_created"]; 
            }
            else  {
                newFileItem.DateCreated = DateTime.UtcNow;
            }

            if (!Convert.IsDBNull(dataReader["last_edit_date"]))  {
                newFileItem.DateModified = (DateTime)dataReader["last_edit_date"];
            }
            else {
                newFileItem.DateModified = DateTime.UtcNow;
            }

            newFileItem.Id = ((string)dataReader["asset_id"]);
            // The name's stem comes from fileName when one is given, otherwise from content_title.
            // Its extension always comes from asset_version, e.g. "report.docx" with "v3.pdf"
            // gives "report.pdf".
            if (fileName != "") {
                newFileItem.Name = System.Web.HttpUtility.HtmlDecode(System.IO.Path.GetFileNameWithoutExtension(fileName)) + System.IO.Path.GetExtension((string)dataReader["asset_version"]);
            } else {
                newFileItem.Name = System.Web.HttpUtility.HtmlDecode((string)dataReader["content_title"]) + System.IO.Path.GetExtension((string)dataReader["asset_version"]);
            }
            // Applies when fileName has an underscore past its first character and no literal
            // apostrophe. Apostrophes produced by HTML decoding then become underscores, e.g. stem
            // "a_b&#39;c" decodes to "a_b'c" and ends as "a_b_c".
            if (fileName != "" && fileName.IndexOf("_") > 0 && fileName.IndexOf("\'") <0 ) {
                newFileItem.Name = newFileItem.Name.Replace("\'","_");
            }
            newFileItem.ContentStatus = (string)dataReader["content_status"];
		
			newFileItem.Type = ItemType.Resource;
			return newFileItem;
		}

		/// <summary>
		/// Folders get a fixed creation date. The modified date comes from last_edit_date, or is
		/// the same fixed date when that column is null. folder_id must hold a long, or the cast
		/// throws.
		/// </summary>
		public static FolderItem CopyFolderDataFromReader( IDataReader dataReader ) {
            System.Globalization.CultureInfo cultureInfo = new System.Globalization.CultureInfo("en-US", false);     // CMS400 likes english US.
            System.Globalization.Calendar calendar = cultureInfo.Calendar;                                            // get its calendar.
            FolderItem newFolderItem = new FolderItem();

			if (!Convert.IsDBNull(dataReader["last_edit_date"]))  {
                newFolderItem.DateCreated = new DateTime(1979, 7, 28, 22, 35, 05, 15, calendar);
                newFolderItem.DateModified = (DateTime)dataReader["last_edit_date"];
			} 
            else {
                newFolderItem.DateCreated = new DateTime(1979, 7, 28, 22, 35, 05, 15, calendar);
                newFolderItem.DateModified = new DateTime(1979, 7, 28, 22, 35, 05, 15, calendar);
			}

			newFolderItem.Id =((((long )dataReader["folder_id"])).ToString()); 
			newFolderItem.Name = (string)dataReader["folder_name"];
			newFolderItem.Type = ItemType.Folder;
			return newFolderItem;
		}

        /// <summary>
        /// Maps a lock row to a LockNull item. Missing dates become the current UTC time.
        /// </summary>
        internal static FolderItem CopyLockDataFromReader(IDataReader dataReader) {
            FolderItem newFileItem = new FolderItem();
            if (!Convert.IsDBNull(dataReader["date_created"])) {
                newFileItem.DateCreated = (DateTime)dataReader["date_created"];
            } else {
                newFileItem.DateCreated = DateTime.UtcNow;
            }

            if (!Convert.IsDBNull(dataReader["date_modified"])) {
                newFileItem.DateModified = (DateTime)dataReader["date_modified"];
            } else {
                newFileItem.DateModified = DateTime.UtcNow;
            }

            newFileItem.Id = ((string)dataReader["id"]);
            newFileItem.Name = ((string)dataReader["lock_name"]);

            newFileItem.Type = ItemType.LockNull;
            return newFileItem;
        }
        /// <summary>
        /// Compares the upper-cased verb with davMethodList, so "propfind" matches. A null method
        /// throws.
        /// </summary>
        public static bool IsDavMethod(string method) {
            return davMethodList.Contains(method.ToUpper());
        }

        #region Normalize and Denormalize Data
        /// <summary>
        /// Each '&amp;' that does not already begin &amp;amp;, &amp;#39;, &amp;quot;, &amp;apos;,
        /// &amp;#160;, &amp;lt; or &amp;gt; becomes &amp;amp;. Then &lt;, &gt;, double quotes and
        /// apostrophes become entities, e.g. "x&lt;y &amp; 'z'" gives "x&amp;lt;y &amp;amp;
        /// &amp;#39;z&amp;#39;".
        /// </summary>
        public static string NormalizeData(string value) {
            // The bound is re-read on each pass because inserts lengthen value.
            for (int count = 0; count <= value.Length - 1; count++) {
                if (value[count] == char.Parse("&")) {
                    string sixChars = "";
                    string fiveChars = "";
                    string fourChars = "";
                    // A window is filled only when enough characters remain, so an '&' near the
                    // end compares against empty strings and gets escaped.
                    if ((count + 6) <= value.Length) {
                        sixChars = value.Substring(count, 6);
                    }
                    if ((count + 5) <= value.Length) {
                        fiveChars = value.Substring(count, 5);
                    }
                    if ((count + 4) <= value.Length) {
                        fourChars = value.Substring(count, 4);
                    }
                    if ((fiveChars != "&amp;") && (fiveChars != "&#39;") && (sixChars != "&quot;") && (sixChars != "&apos;") && (sixChars != "&#160;") && (fourChars != "&lt;") && (fourChars != "&gt;")) {
                        value = value.Insert(count + 1, "amp;");
                        // Skips the inserted "amp;" so it is not scanned again.
                        count += 4;
                    }
                }
            }
            value = value.Replace("<", "&lt;");
            value = value.Replace(">", "&gt;");
            value = value.Replace("\"", "&quot;");
            value = value.Replace("\'", "&#39;");
            return value.Replace("\'", "''");
        }
        public static string DmsNormalizeData(string value) {
            return value.Replace("\'", "_");
        }
        #endregion


        /// <summary>
        /// Returns false for a null context. Returns true for a DAV verb, or for a lowercased
        /// app-relative path that starts or ends with one of the DAV or work-area root constants.
        /// </summary>
        public static bool IsDavFile(HttpContext context) {
            if (context == null) {
                return false;
            }
            if (IsDavMethod(context.Request.HttpMethod)) {
                return true;
            }
            string appRelativePath = context.Request.AppRelativeCurrentExecutionFilePath.ToLower();
            if (appRelativePath.StartsWith("~" + EkDavProtocol.Constants.imaginaryRootWithSlashEnd)
                || appRelativePath.EndsWith("~" + EkDavProtocol.Constants.imaginaryRootWithSlash)
                || appRelativePath.StartsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaRoot)
                || appRelativePath.EndsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaRoot)
                || appRelativePath.StartsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaExpRoot)
                || appRelativePath.EndsWith("~" + EkDavProtocol.Constants.imaginaryWorkAreaExpRoot)) {
                    return true;
            }

            return false;
        }

        public static bool IsAssetFile(HttpContext context) {
            if (context == null) {
                return false;
            }
            return IsAssetFile(context.Request.PhysicalPath.ToLower());
        }
        /// <summary>
        /// Matching is case-sensitive. Paths under \assets\ match, except thumb_ and orig_ files
        /// and _indexed\ folders; e.g. "c:\site\assets\12\thumb_a.png" gives false.
        /// </summary>
        public static bool IsAssetFile(string PhysicalPath) {
            if (PhysicalPath.IndexOf(@"\assets\") >= 0 && PhysicalPath.IndexOf(@"\thumb_") < 0 &&
                                 PhysicalPath.IndexOf(@"\orig_") < 0 && PhysicalPath.IndexOf(@"_indexed\") < 0) {
                return true;
            }
            return false;
        }
        /// <summary>
        /// context must not be null here.
        /// </summary>
        public static bool IsPrivateAssetFile(HttpContext context) {
        return IsPrivateAssetFile(context.Request.PhysicalPath.ToLower());
        }


        /// <summary>
        /// Unlike IsAssetFile, _indexed\ paths are not excluded here.
        /// </summary>
        public static bool IsPrivateAssetFile(string PhysicalPath) {
            if (PhysicalPath.IndexOf(@"\privateassets") >= 0 && PhysicalPath.IndexOf(@"\thumb_") < 0 && PhysicalPath.IndexOf(@"\orig_") < 0) {
                return true;
            }
            return false;
        }


        static readonly string[] davMethods = new string[]{ 
                "OPTIONS",
                "PROPFIND",
                "PUT",
                "LOCK",
                "UNLOCK",
                "MOVE",
                "COPY",
                "GETLIB",
                "PROPPATCH",
                "MKCOL",
                "DELETE",
                "(GETSOURCE)",
                "(HEADSOURCE)",
                "(POSTSOURCE)"};
        /// <summary>
        /// Static initializers run in textual order, so davMethods must stay above this line, or
        /// the HashSet constructor receives null.
        /// </summary>
        static readonly HashSet<string> davMethodList = new HashSet<string>(davMethods);
	}

	/// <summary>
	/// LockNull marks lock rows, Resource marks content and Folder marks folders in the readers
	/// above.
	/// </summary>
	public enum ItemType {
		LockNull, 
		Resource, 
		Folder
	}

	public enum ContentAction {
		Add, 
		Copy, 
		Replace, 
		Update
	}
	
	internal enum AdaptiveImageSettingMigrationStage {
        Startup,
        ReadSettings,
        ReadLegacySettings,
        SaveSettings,
        ClearBreakpoints,
        SaveBreakpoints
    }
}
