/*
 * Holds process-wide settings and lookup tables for database sync, all filled once by the static
 * constructor: scope names to local ids, folder-bearing tables to their folder column, and
 * workflow tables to custom key columns. It also fixes a work directory beside the executing
 * assembly and creates it if missing; that directory doubles as the log path and the default
 * batching directory. Small helpers translate between type names and EkSqlDbType, build column
 * size suffixes for DDL, and convert a tombstone period to hours. Another runs a script that fills
 * syncfolder with the folders to sync.
 */
using System;
using System.Collections.Generic;
using System.Text;
using Jallavik.DbSync.Core.Enum;
using System.IO;
using Jallavik.FileSync.Common;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Data.SqlClient;
using System.Linq;
namespace Jallavik.DbSync.Core
{
    public static class Runtime
    {
        /// <summary>
        /// A single shared conflict list handed out by Conflict; the reference never changes, so
        /// every caller gets the same instance.
        /// </summary>
        private static readonly ConflictRowList _conflict = new ConflictRowList();

        private static readonly string _assemblyLocation;
        private static readonly string _workLocation;
        private static string _logPath = "";
        private static readonly int _batchSize = 250;

        private static readonly string _batchingDirectory = "";

        private static readonly bool _cleanupBatchingDirectory = true;

        /// <summary>
        /// Maps scope names to local ids and is filled in the static constructor. Lookups use the
        /// default comparer, so names are case sensitive and must match the lower-case keys
        /// exactly.
        /// </summary>
        private static readonly Dictionary<string, int> _scopeMapper = new Dictionary<string, int>();

        /// <summary>
        /// Matches a GO at the start of any line, in any case, so a script can be split into
        /// batches. A line that only begins with a longer word, such as "goto", is not matched.
        /// </summary>
        private static readonly Regex regex = new Regex(@"^GO\b", RegexOptions.Multiline | RegexOptions.IgnoreCase);

        /// <summary>
        /// Order matters here: _folderMapping has no initializer and is created in this body, while
        /// _scopeMapper and _wfTableCutomPk already exist because static field initializers run
        /// before the constructor body.
        /// </summary>
        static Runtime()
        {
            _scopeMapper.Add("jallavik", 1);
            _scopeMapper.Add("workflow", 2);
            _scopeMapper.Add("custom", 3);
            _scopeMapper.Add("history", 4);
            _scopeMapper.Add("aspnet", 5);
            _scopeMapper.Add("search", 6);
            _scopeMapper.Add("notification", 7);
            _scopeMapper.Add("content", 8);
            _scopeMapper.Add("packagedefn", 9);
            _scopeMapper.Add("folder", 10);
            _scopeMapper.Add("ugc", 11);
            _scopeMapper.Add("users",12);
            _scopeMapper.Add("groups", 13);
            _scopeMapper.Add("taxonomy",14);
            _scopeMapper.Add("menu",15);
            _scopeMapper.Add("collections",16);
            _assemblyLocation = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);

            // Strips a trailing '/' and then a trailing '\' so the appended \Database never
            // doubles a separator; for example C:\app\ becomes C:\app\Database.
            string temporaryAssemblyLocalSchemaPath = _assemblyLocation.TrimEnd(new char[] { '/' });
            _workLocation = temporaryAssemblyLocalSchemaPath.TrimEnd(new char[] { '\\' }) + "\\Database";

            // Tables whose rows carry a folder id, each mapped to that column; library uses
            // parent_id instead of folder_id.
            _folderMapping = new Dictionary<string, string>();
            _folderMapping.Add("content_folder_tbl", "folder_id");
            _folderMapping.Add("folder_to_template_tbl", "folder_id");
            _folderMapping.Add("content", "folder_id");
            _folderMapping.Add("content_edit", "folder_id");
            _folderMapping.Add("save_tbl", "folder_id");
            _folderMapping.Add("tasks", "folder_id");
            _folderMapping.Add("content_history", "folder_id");
            _folderMapping.Add("library", "parent_id");
            _folderMapping.Add("library_folder_tbl", "folder_id");
            // Created up front because LogPath and BatchingDirectory fall back to this directory.
            if (!Directory.Exists(_workLocation))
            {
                Directory.CreateDirectory(_workLocation);
            }
            // _logPath starts empty, so this takes the work location unless that initial value is
            // changed.
            if (String.IsNullOrEmpty(_logPath))
            {
                _logPath = _workLocation;
            }
            // Custom key columns for workflow tables, keyed by lower-case table name. Split does
            // not trim, so the entries are written without spaces.
            _wfTableCutomPk.Add("instancestate", "uidinstanceid".Split(','));
            _wfTableCutomPk.Add("completedscope", "completedscopeid,uidinstanceid".Split(','));

            _wfTableCutomPk.Add("workflow", "workflowtypeid".Split(','));
            _wfTableCutomPk.Add("userevent", "usereventid".Split(','));
            _wfTableCutomPk.Add("trackingprofile", "workflowtypeid,version".Split(','));
            _wfTableCutomPk.Add("activityexecutionstatusevent", "activityexecutionstatuseventid,workflowinstanceinternalid,activityinstanceid".Split(','));
            _wfTableCutomPk.Add("trackingdataitemannotation", "trackingdataitemid,workflowinstanceinternalid".Split(','));
            _wfTableCutomPk.Add("eventannotation", "workflowinstanceinternalid,eventid,eventtypeid".Split(','));
            _wfTableCutomPk.Add("addedactivity", "workflowinstanceeventid,workflowinstanceinternalid,activitytypeid".Split(','));
            _wfTableCutomPk.Add("removedactivity", "workflowinstanceinternalid,workflowinstanceeventid,qualifiedname,parentqualifiedname".Split(','));
            _wfTableCutomPk.Add("trackingpartitionsetname", "partitionid".Split(','));

        }

        public static ConflictRowList Conflict
        {
            get
            {
                return _conflict;
            }
        }
         /// <summary>
         /// Scans the executing assembly's custom attributes and takes the ProductVersion of the
         /// first ProductVersionAttribute found. Exceptions are written to the console and
         /// swallowed, so a failed lookup or a missing attribute gives an empty string; a found
         /// version is returned lower-cased.
         /// </summary>
         public static string ReleaseVersion()
        {
            string jallavikVersion = string.Empty;
            try
            {
                object[] attributes = Assembly.GetExecutingAssembly().GetCustomAttributes(false);
                ProductVersionAttribute productVersionAttribute;

                foreach (object attribute in attributes)
                {
                    try
                    {
                        productVersionAttribute = attribute as ProductVersionAttribute;
                        if (productVersionAttribute != null)
                        {
                            jallavikVersion = productVersionAttribute.ProductVersion;
                            break;
                        }
                    }
                    catch (Exception e)
                    {
                        ConsoleWriter.WriteLine(e);
                    }
                }
            }
            catch (Exception e)
            {
                ConsoleWriter.WriteLine(e);
            }
            DebugWriter.WriteLine("info", string.Format("jallavikVersion={0} (from {1}) for the currently executing assembly", jallavikVersion, "ProductVersionAttribute"));             
            return jallavikVersion.ToLower();
        } 
        public static string AssemblyLocation { get { return _assemblyLocation; } }
        public static string WorkLocation { get { return _workLocation; } }
        /// <summary>
        /// Ends in exactly one backslash: trailing backslashes are trimmed before one is added, so
        /// a path with one or more trailing backslashes and the same path without any come out the
        /// same.
        /// </summary>
        public static string LogPath { get { return _logPath.TrimEnd(new char[] { '\\' }) + '\\'; } }
        public static int BatchSize { get { return _batchSize; } }
        public static Regex RegEx { get { return regex; } }
        /// <summary>
        /// Converts a period to hours: 24 per unit, then times 31 for Month or 372 for Year; any
        /// other unit keeps 24 per unit. For example, a period of 2 in Month gives 24*2*31 = 1488
        /// hours, and 1 Year gives 24*372 = 8928.
        /// </summary>
        public static int TombstoneHours(int TombstonePeriod, TombstoneUnit TombstoneUnit)
        {
            TombstoneUnit u = TombstoneUnit;
            int hours = 24;
            int p = TombstonePeriod;
            hours = hours * p;
            switch (u)
            {
                case TombstoneUnit.Month:
                    hours = hours * 31;
                    break;
                case TombstoneUnit.Year:
                    hours = hours * 372;
                    break;
                default:
                    break;
            }
            return hours;
        }
        public static bool CleanupBatchingDirectory { get { return _cleanupBatchingDirectory; } }
        /// <summary>
        /// An empty _batchingDirectory means the work location is used.
        /// </summary>
        public static string BatchingDirectory { get { return string.IsNullOrEmpty(_batchingDirectory) ? _workLocation : _batchingDirectory; } }
        /// <summary>
        /// Returns the id registered for scopeName, or 0 for an unknown name. When the site version
        /// is not compatible with LocalStageSync, ids above 7 are also reported as 0: content (8)
        /// through collections (16) give 0, while aspnet still gives 5.
        /// </summary>
        public static int ScopeLocalId(string scopeName, CmsVersion siteVersion)
        {
            int scopeLocalId = 0;
            if (_scopeMapper.TryGetValue(scopeName, out scopeLocalId))
            {
                if (!EWSCompatibilityHelper.IsCompatible(EWSFunctionality.LocalStageSync, siteVersion) && scopeLocalId > 7)
                    return 0;
                else
                    return scopeLocalId;
            }
            else
                return 0;
        }
        /// <summary>
        /// sql_variant is handled separately because its enum member is Variant. Every other name
        /// goes to Enum.Parse case-insensitively, which throws ArgumentException when no member
        /// matches.
        /// </summary>
        internal static EkSqlDbType GetType(string v)
        {
            switch (v)
            {
                case "sql_variant":
                    return EkSqlDbType.Variant;
                default:
                    return ((EkSqlDbType)System.Enum.Parse(typeof(EkSqlDbType), v, true));
            }
        }
        /// <summary>
        /// Inverse of GetType: Variant goes back to sql_variant, and every other member uses its
        /// enum name.
        /// </summary>
        internal static string GetSqlType(EkSqlDbType t)
        {
            switch (t)
            {
                case EkSqlDbType.Variant:
                    return "sql_variant";
                default:
                    return t.ToString();

            }
        }
        /// <summary>
        /// Builds the size suffix for a column definition. Any type containing char, such as
        /// varchar or nchar, gets its length, or (max) when length is zero or negative. Any type
        /// containing decimal gets a fixed (18,6), and other types get nothing. For example,
        /// nvarchar with 50 gives " (50)", and varchar with -1 gives " (max)".
        /// </summary>
        internal static string GetLength(string type, int length)
        {
            if (type.IndexOf("char", StringComparison.InvariantCultureIgnoreCase) != -1)
            {
                if (length > 0)
                    return " (" + length + ")";
                return " (max)";
            }
            else if (type.IndexOf("decimal", StringComparison.InvariantCultureIgnoreCase) != -1)
                return " (18,6)";
            return string.Empty;
        }
        static Dictionary<string, string> _folderMapping;
        /// <summary>
        /// Get mapping column for table
        /// </summary>
        /// <param name="tableName">table_name</param>
        /// <returns>folderid column or null</returns>
        internal static string GetFolerMappingColumn(string tableName)
        {
            // TryGetValue leaves value null on a miss, so the literal text null is returned
            // explicitly; callers always receive a string, never a null reference.
            string value = "null";
            if (_folderMapping.TryGetValue(tableName, out value))
                return value;
            return "null";
        }
        internal static string GetFolerMappingAliasColumn(string tableName)
        {
            // Same lookup, but a mapped column gets the alias prefix i., giving i.folder_id or
            // i.parent_id.
            string value = "null";
            if (_folderMapping.TryGetValue(tableName, out value))
                return "i." + value;
            return "null";
        }
        /// <summary>
        /// Select folder
        /// Id 0 indicates whole domain
        /// </summary>
        /// <param name="connectionString"></param>
        /// <param name="folderId"></param>
        internal static void SelectFolder(string connectionString, long folderId, bool isDomain = true)
        {
            // The script first clears syncfolder and seeds @tbl with the root folders to walk. For
            // a domain it also stores folder 0 and every hidden folder directly. It then seeds
            // each top-level visible folder whose folder_type is not 2, plus the chosen folder
            // even when it is type 2. Otherwise only the chosen folder is seeded.
            StringBuilder script = new StringBuilder();

            //select all the associated folders.

            script.AppendLine("delete from syncfolder;");
            script.AppendLine("declare @tbl table(folder_id bigint primary key clustered)");
            if (isDomain)
            {
                script.AppendLine("insert into syncfolder (folder_id)values(0);");

                script.AppendLine("insert into syncfolder(folder_id) select folder_id from content_folder_tbl where hidden=1;");

                script.AppendLine("insert into @tbl select folder_id from content_folder_tbl where parent_id=0 and folder_id<>0 and hidden=0 and (folder_id=@folder_id or folder_type<>2)");

            }
            else
            {
                script.AppendLine("insert into @tbl (folder_id)values(@folder_id);");
            }
            // @folder_id holds the parameter until here and is the loop cursor afterwards, so the
            // seeding above must stay before this reset. Starting at -1 lets the first pass pick
            // the smallest seed; each later pass takes the next larger id, and the loop ends when
            // none remain.
            script.AppendLine("set @folder_id=-1");
            script.AppendLine("while(1=1)");
            script.AppendLine("begin");
            script.AppendLine(" select top 1 @folder_id=folder_id from @tbl where folder_id>@folder_id order by folder_id asc");
            script.AppendLine(" if(@@rowcount>0)");
            script.AppendLine(" begin");
            // For the current root, the recursive CTE collects the root and every visible
            // descendant; a hidden folder stops its subtree. maxrecursion 255 makes a deeper tree
            // raise an error rather than recurse further.
            script.AppendLine("     with syncfoldercte(folder_id, parent_id)");
            script.AppendLine("     as(");
            script.AppendLine("     select folder_id, parent_id from content_folder_tbl where folder_id = @folder_id  and hidden=0");
            script.AppendLine("     union all");
            script.AppendLine("     select f.folder_id, f.parent_id from content_folder_tbl f join syncfoldercte on f.parent_id = syncfoldercte.folder_id where f.folder_id <> @folder_id and hidden=0");
            script.AppendLine("     )");
            script.AppendLine("     insert into syncfolder select folder_id from syncfoldercte option(maxrecursion 255)");
            script.AppendLine(" end");
            script.AppendLine(" else");
            script.AppendLine("     break;");
            script.AppendLine("end");
            try
            {
                using (SqlConnection conn = new SqlConnection(connectionString))
                {
                    using (SqlCommand sqlCommand = new SqlCommand(script.ToString(), conn))
                    {
                        sqlCommand.Parameters.Add("@folder_id", System.Data.SqlDbType.BigInt).Value = folderId;
                        conn.Open();
                        sqlCommand.ExecuteNonQuery();
                    }
                }
            }
            catch (Exception)
            {
                throw;
            }
        }
        static Dictionary<string, string[]> _wfTableCutomPk = new Dictionary<string, string[]>();
        /// <summary>
        /// Overrides a column's key flag for the listed workflow tables. For those tables it
        /// returns whether the lower-cased column name is in the list and ignores value; for any
        /// other table, value comes back unchanged. The table name is matched case-sensitively, so
        /// for example completedscope with UidInstanceId and false gives true.
        /// </summary>
        internal static bool CheckInternalKey(string tableName, string columnName, bool value)
        {
            if (_wfTableCutomPk.ContainsKey(tableName))
            {
                string[] columns;
                if (_wfTableCutomPk.TryGetValue(tableName, out columns))
                {
                    if (columns.Contains(columnName.ToLower()))
                        return true;
                    return false;
                }
                else
                    return value;
            }
            else
                return value;
        }
        /// <summary>
        /// Lower-cases the version and cuts it at the first "sp", so 9.1sp2 gives 9.1; a version
        /// without "sp" is only lower-cased.
        /// </summary>
        private static string CleanVersion(string version)
        {
            version = version.ToLower();
            int svstart = version.IndexOf("sp");
            if (svstart != -1)
            {
                return version.Substring(0, svstart);
            }
            else
                return version;
        }
    }
}
