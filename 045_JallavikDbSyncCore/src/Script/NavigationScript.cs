/*
 * Prepares the fixed SQL texts used around a sync run once, in the static constructor, and exposes
 * each through a read-only property. Most texts take SQL parameters, as their property comments
 * name. The restore and backup texts instead use {0}-style placeholders for database names and
 * file paths, to be filled by formatting.
 */
using System.Text;
using Jallavik.DbSync.Core.Script.Template;

namespace Jallavik.DbSync.Core.Script
{
    /// <summary>
    /// Wrap in double qoutes, to support spaces. 
    /// Ignore fancy methods to create sql statement. 
    /// just replace token and return the statement.
    /// </summary>
    internal static class NavigationScript
    {
        private static readonly string _serverInfo;
        private static readonly string _stagedSql;
        private static readonly string _selectSyncSchema;
        private static readonly string _updateSyncSchema;        
        private static readonly string _ddlscript;
        private static readonly string _restoreSql;
        private static readonly string _restoredb;
        private static readonly string _backupdb;
        /// <summary>
        /// Every field is set to empty first and then rebuilt; sb is reused and cleared with Length
        /// = 0 before each script.
        /// </summary>
        static NavigationScript()
        {
            _serverInfo=string.Empty;
            _stagedSql = string.Empty;
            _selectSyncSchema = string.Empty;
            _updateSyncSchema = string.Empty;
            _ddlscript = string.Empty;
            _restoreSql=string.Empty;
            _restoredb= string.Empty;
            _backupdb=string.Empty;
            StringBuilder sb = new StringBuilder();

            #region Server info

            _serverInfo = SQLTemplate.Get("EndPointInfo");
            #endregion

            #region Check whether the scope is staged
            sb.Length = 0;
            // @staged stays 0 unless a scope_info row matches @scope, so a missing scope still
            // yields a value of 0.
            sb.AppendLine("set @staged=0;");
            sb.AppendLine("select @staged=1 from scope_info where scope_name=@scope");
            _stagedSql = sb.ToString();
            #endregion

            #region Check whether the destination has got any additional changes
            sb.Length = 0;
            sb.AppendLine("set @scopeevent =0;");
            // Without the DDLScopeSchemaAudit table the answer is 0. Otherwise it is 1 only when
            // an audit entry is dated at or after the scope's sync_scope_datetime. If no scope row
            // matches, that date stays null, the comparison is never true, and the answer stays 0.
            // Errors inside the try are swallowed, which also leaves 0.
            sb.AppendLine("if(not exists(select name from sys.objects where (name='DDLScopeSchemaAudit') and (type='u')))");
            sb.AppendLine("select @scopeevent=0 ");
            sb.AppendLine("else");
            sb.AppendLine("begin");
            sb.AppendLine("begin try ");
            sb.AppendLine("declare @attempteddate datetime");
            sb.AppendLine("select @attempteddate=sync_scope_datetime from scope_info where sync_scope_name=@sync_scope_name");
            sb.AppendLine("if(exists (select ObjectName from DDLScopeSchemaAudit where attempteddate>=@attempteddate))");
            sb.AppendLine("select @scopeevent=1");
            sb.AppendLine("end try");
            sb.AppendLine("begin catch");
            sb.AppendLine("end catch");
            sb.AppendLine("end");            
            _ddlscript = sb.ToString();
            #endregion
            #region Backup Staged database
            sb.Length = 0;
            // Returns nine result sets in this fixed order: languages, the listed users, groups,
            // their memberships and preferences, folder 0, its templates and template links, and
            // the URL alias settings.
            sb.AppendLine("select * from language_type;");
            sb.AppendLine("select * from users where (user_id=1 or user_id=999999999);");
            sb.AppendLine("select * from usergroups where usergroup_id in (1,2);");
            sb.AppendLine("select * from user_to_group_tbl where user_id in (1,999999999) and usergroup_id in (1,2);");
            sb.AppendLine("select * from users_pref_tbl where (user_id=0 or user_id=1 or user_id=999999999);");
            sb.AppendLine("select * from content_folder_tbl where folder_id=0;");
            sb.AppendLine("select * from templates_tbl where template_id in (select template_id from folder_to_template_tbl where folder_id=0);");
            sb.AppendLine("select * from folder_to_template_tbl where folder_id=0;");
            sb.AppendLine("select * from urlaliassettings_tbl");
            _restoreSql = sb.ToString();

            sb.Length = 0;
            // Placeholders are {0} for the database name and {1} for the backup file, plus two
            // MOVE pairs, {2}/{3} and {4}/{5}, each a logical file name and its new physical path.
            // Single-user mode with immediate rollback drops other connections first, and a failed
            // restore puts the database back in multi-user mode. The go lines are batch separators
            // that SQL Server does not accept inside a command, so the text must be split into
            // batches, for instance with Runtime.RegEx, before it runs.
            sb.AppendLine("ALTER DATABASE [{0}]  SET SINGLE_USER WITH  ROLLBACK IMMEDIATE");
            sb.AppendLine("go");
            sb.AppendLine("begin try");
            sb.AppendLine("RESTORE DATABASE [{0}] FROM DISK = N'{1}' WITH REPLACE,MOVE N'{2}' TO N'{3}',  MOVE N'{4}' TO N'{5}'");
            sb.AppendLine("end try");
            sb.AppendLine("begin catch");
            sb.AppendLine("ALTER DATABASE [{0}] SET MULTI_USER");
            sb.AppendLine("end catch");
            sb.AppendLine("go");
            sb.AppendLine("go");
            _restoredb = sb.ToString();

             sb.Length = 0;
            // Placeholders are {0} for the database, {1} for the target file and {2} for the
            // backup set name. NOINIT appends to an existing file instead of overwriting it, and
            // STATS = 10 reports progress every ten percent.
            sb.AppendLine("BACKUP DATABASE [{0}] TO  DISK = N'{1}' WITH NOFORMAT, NOINIT,  NAME = N'{2}', SKIP, NOREWIND, NOUNLOAD,  STATS = 10");              
            _backupdb = sb.ToString();
            #endregion
               
            // The select reads scope_info, while the update writes scope_description in
            // scope_config.
            _selectSyncSchema = "select sync_scope_schema from scope_info where sync_scope_name=@scopename";
            _updateSyncSchema = "update scope_config set scope_description=@scope_description where scope_name=@scope_name";
        }
        /// <summary>
        /// Sql to select Feature information for source and destination
        /// </summary>
        internal static string ServerInfoSql { get { return _serverInfo; } }
        /// <summary>
        /// Sql to return True or False, if chosen scope is staged.
        /// param@scope
        /// </summary>
        internal static string CheckStagedSql
        {
            get { return _stagedSql; }
        }
        /// <summary>
        /// Sql to return changed schema.
        /// param@scopename
        /// </summary>
        internal static string SelectSyncSchema { get { return _selectSyncSchema; } }
        /// <summary>
        /// Sql to update the chged schema
        /// param@scope_description
        /// param@scope_name
        /// </summary>
        internal static string UpdateSyncSchema { get { return _updateSyncSchema; } }
        /// <summary>
        /// Sql to detect whether the destination has got any additional changes
        /// result is 0 or 1
        /// </summary>
        internal static string DDLEventSql { get { return _ddlscript; } }
        /// <summary>
        /// SQL to backup
        /// </summary>
        internal static string RestorableDataSql { get { return _restoreSql; } }
        /// <summary>
        /// Database restore SQL
        /// </summary>
        internal static string RestoreDatabase { get { return _restoredb; } }
        /// <summary>
        /// SQL Database backup sql
        /// </summary>
        internal static string BackupDatabase { get { return _backupdb; } }
    }
}
