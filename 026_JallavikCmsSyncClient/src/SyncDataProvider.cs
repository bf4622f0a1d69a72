/*
 * Reads and writes sync relationships, their child profiles, scope configurations, sync settings,
 * conflict review rows and sync history in the SQL Server database named by
 * LegacySyncConfig.ConnectionString. Relationships and profiles both live in the scheduler table:
 * top-level rows (parentsyncid 0) become Relationship objects, and rows pointing at a
 * relationship's scheduleid become its Profile objects. Reads go through GetSchedulerTableOrdinals
 * once per result set, then through GetRelationship, GetProfile, GetSchedule and LoadProfileBase
 * for each row. Loading a relationship also loads its profiles with a second query. Most public
 * methods open and dispose their own connection, so calls share no state beyond the database.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Jallavik.DbSync.Core;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using System.Runtime.Caching;
using System.Text;
using System.Security.Principal;
using System.Linq;
using System.ServiceModel;
using System.Data;

namespace Jallavik.Cms.Sync.Client
{
    using ServiceConfiguration = Jallavik.WindowsServices.Common.ServiceConfiguration;
    /// <summary>
    /// Implements ISyncDataProvider with no instance fields, only constants, so an instance carries
    /// no state between calls and any call order is allowed; each method builds its command from
    /// the connection string it reads at call time.
    /// </summary>
    public class SyncDataProvider : ISyncDataProvider
    {
        /// <summary>
        /// Holds the column positions of a scheduler result set. GetSchedulerTableOrdinals resolves
        /// them once from the reader's schema, and the row mappers then read each row by index
        /// instead of looking names up again per row.
        /// </summary>
        public class SchedulerTableOrdinals
        {
            public int ParentIdColumn { get; set; }
            public int IdColumn { get; set; }
            public int NameColumn { get; set; }
            public int DescColumn { get; set; }
            public int StartTimeColumn { get; set; }
            public int UtcColumn { get; set; }
            public int LastRunTimeColumn { get; set; }
            public int NextRunTimeColumn { get; set; }
            public int LastRunResultColumn { get; set; }
            public int TriggerIntervalColumn { get; set; }
            public int TriggerFrequencyColumn { get; set; }
            public int TriggerActionColumn { get; set; }
            public int StatusColumn { get; set; }
            public int DateCreatedColumn { get; set; }
            public int DateModifiedColumn { get; set; }
            public int ServerTypeColumn { get; set; }
            public int ExternalArgsColumn { get; set; }
            public int PackageIdColumn { get; set; }
        }
        /// <summary>
        /// Column positions for one sync_settings row, filled by GetSyncSettingsTableOrdinals and
        /// consumed by GetSyncSettings.
        /// </summary>
        public class SyncSettingsTableOrdinals
        {
            public int IdColumn { get; set; }
            public int MemoryDataCacheSizeColumn { get; set; }
            public int RemoteSqlConnectionColumn { get; set; }
            public int ApplicationTranSizeColumn { get; set; }
            public int ScriptEncryptionColumn { get; set; }
            public int CollisionActionColumn { get; set; }
            public int BackUpActionColumn { get; set; }
            public int BackUpDeviceColumn { get; set; }
        }

        /// <summary>
        /// Every child row under one parent, whatever its status. A relationship is a scheduler row
        /// with parentsyncid 0, and its profiles are rows whose parentsyncid equals the
        /// relationship's scheduleid, so this serves both GetProfiles (parent = relationship id)
        /// and the filtered GetRelationships overload (parent = 0).
        /// </summary>
        private const string SqlGetSchedules = "SELECT * FROM scheduler WHERE parentsyncid = @parentsyncid";
        /// <summary>
        /// Top-level rows whose server_type equals the supplied value exactly; GetRelationships
        /// always passes parentsyncid 0.
        /// </summary>
        private const string SqlGetSchedulesForProfile = "SELECT * FROM scheduler WHERE parentsyncid = @parentsyncid and server_type=@server_type";
        /// <summary>
        /// The inverse match: every server_type except the supplied one. GetRelationships passes 0
        /// here, so the result is every top-level row whose server_type is not 0.
        /// </summary>
        private const string SqlGetSchedulesForCloudProfile = "SELECT * FROM scheduler WHERE parentsyncid = @parentsyncid and server_type != @server_type";
        private const string SqlGetSchedule = "SELECT * FROM scheduler WHERE scheduleid = @scheduleid";
        /// <summary>
        /// Returns the parent row of the given schedule. For a profile id it yields the owning
        /// relationship row; for a relationship id the subquery yields 0, so a row comes back only
        /// if some row has scheduleid 0.
        /// </summary>
        private const string SqlGetScheduleByChild = "SELECT * FROM scheduler WHERE scheduleid IN (SELECT parentsyncid FROM scheduler WHERE scheduleid = @scheduleid)";
        /// <summary>
        /// Deletion only changes status to 0; the row stays. The profile-name checks filter on
        /// status != 0 and stop seeing it, but lookups by scheduleid such as SqlGetSchedule and
        /// SqlGetSchedules still return it.
        /// </summary>
        private const string SqlDeleteSchedule = "UPDATE scheduler SET status = 0 WHERE scheduleid = @scheduleid";
        private const string SqlUpdateSchedule = "cms_updateschedule";
        private const string SqlAddSchedule = "cms_addschedule";
        //Sync Settings
        private const string SqlGetSyncSettings = "select * from sync_settings where profile_id = @profile_id";
        /// <summary>
        /// Stored procedure called by Update(DbSyncSettings) with one parameter per sync_settings
        /// column.
        /// </summary>
        private const string SqlUpdateSyncSettings = "cms_updatesyncsettings";
        /// <summary>
        /// Single-column read used by GetNextRunTime; no row and a null value both end up as
        /// DateTime.MinValue there.
        /// </summary>
        private const string SqlGetNextRunTime = "SELECT nextruntime FROM scheduler WHERE scheduleid=@scheduleid";
        /// <summary>
        /// Scalar function call; GetFolderPathForID turns every '/' in the returned string into a
        /// backslash.
        /// </summary>
        private const string SqlGetParentFolderRecursive = "select [dbo].[GetParentFolderRecursive](@folderId)";
        //Conflicts and Conflict tracking
        private const string SqlConflictsExist = "SELECT dbo.DuplicateExists() as ReturnValue";
        /// <summary>
        /// Counts conflict rows not yet reviewed; IsConflictReviewPending turns this count into a
        /// bool.
        /// </summary>
        private const string SqlConflictReviewPending = "select count(*) from sync_resolve_tbl where reviewed=0";
        //Configurations
        private const string SqlGetAllConfigurations = "SELECT distinct scope_name, scope_table, scope_sync_on FROM scope_config_locker WHERE scope_sync_on = 1 ;";
        /// <summary>
        /// Picks one scope row by name. A row qualifies only if it has a description or is not the
        /// default, and ordering isdefault ascending puts a non-default row ahead of a default one
        /// when both qualify.
        /// </summary>
        private const string SqlGetConfiguration = "SELECT top 1 scope_name, scope_table, scope_sync_on FROM scope_config_locker WHERE scope_name = @scopename AND (scope_description is not null or IsDefault=0) order by isdefault asc";
        /// <summary>
        /// Adding and updating a scope call the same procedure, so addScopeConfiguration and
        /// updateScopeConfiguration send identical parameters and behave the same.
        /// </summary>
        private const string SqlAddConfiguration = "sync_updatescopeconfig";
        private const string SqlUpdateConfiguration = "sync_updatescopeconfig";
        //External Args
        private const string SqlGetExternalArgs = "select external_args from scheduler where scheduleid=@scheduleid";
        /// <summary>
        /// Writes external_args on the given row and on every row whose parent it is, so setting it
        /// on a relationship id also overwrites the value on all of that relationship's profiles.
        /// </summary>
        private const string SqlSetExternalArgs = "update scheduler set external_args=@external_args where scheduleid=@scheduleid or parentsyncid=@scheduleid";

        /// <summary>
        /// Column names of the scheduler table, used only through GetSchedulerTableOrdinals; a
        /// renamed database column needs the matching constant changed here or every scheduler read
        /// throws.
        /// </summary>
        private class SchedulerTable
        {
            public const string ParentIdColumn = "parentsyncid";
            public const string IdColumn = "scheduleid";
            public const string NameColumn = "schedulename";
            public const string DescColumn = "scheduledesc";
            public const string StartTimeColumn = "starttime";
            public const string UtcColumn = "utc";
            public const string LastRunTimeColumn = "lastruntime";
            public const string NextRunTimeColumn = "nextruntime";
            public const string LastRunResultColumn = "lastrunresult";
            public const string TriggerIntervalColumn = "triggerinterval";
            public const string TriggerFrequencyColumn = "triggerfrequency";
            public const string TriggerActionColumn = "triggeraction";
            public const string StatusColumn = "status";
            public const string DateCreatedColumn = "date_created";
            public const string DateModifiedColumn = "date_modified";
            public const string ServerTypeColumn = "server_type";
            public const string ExternalArgsColumn = "external_args";
            public const string PackageIdColumn = "CmsPackageId";
        }

        /// <summary>
        /// Column names of sync_settings, resolved by GetSyncSettingsTableOrdinals for GetItem.
        /// </summary>
        private class SyncSettingsTable
        {
            public const string SyncSettingId = "profile_id";
            public const string MemoryDataCacgeSize = "memory_data_cache_size";
            public const string RemoteSqlConnection = "remote_sql_connection";
            public const string ApplicationTranscationSize = "application_tran_size";
            public const string ScriptEncryption = "script_encryption";
            public const string CollisionAction = "collision_action";
            public const string BackUpAction = "backup_action";
            public const string BackUpDevice = "backup_device";
        }

        /// <summary>
        /// Returns top-level rows only (parentsyncid 0). A serverType of -1 selects every row whose
        /// server_type is not 0; any other value selects rows with exactly that server_type, for
        /// example 2 returns only server_type 2 rows. Each row goes through GetRelationship, which
        /// runs one more query per row to load its profiles.
        /// </summary>
        public System.Collections.Generic.List<Relationship> GetRelationships(int serverType = 0)
        {
            var result = new List<Relationship>();
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    // -1 is a sentinel that picks the cloud query, not a stored server type. It is
                    // replaced by 0 in the parameter below, so the != comparison excludes rows
                    // with server_type 0.
                    if (serverType == -1)
                        command.CommandText = SqlGetSchedulesForCloudProfile;
                    else
                        command.CommandText = SqlGetSchedulesForProfile;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@parentsyncid", SqlDbType.BigInt).Value = 0;
                    command.Parameters.Add("@server_type", SqlDbType.BigInt).Value = (serverType == -1 ? 0 : serverType);
                    connection.Open();
                    
                    using (var dataReader = command.ExecuteReader())
                    {
                        // Ordinals come from the result-set schema before the first Read, so they
                        // resolve even when no rows match. A missing scheduler column throws here
                        // before any row is mapped.
                        var ordinals = this.GetSchedulerTableOrdinals(dataReader);
                        while (dataReader.Read())
                        {
                            var item = this.GetRelationship(dataReader, ordinals);
                            result.Add(item);
                        }
                    }
                }
            }

            return result;
        }

        public System.Collections.Generic.List<Relationship> GetRelationships(int serverType = 0, bool isFilteredSync = false)
        {
            var result = new List<Relationship>();
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    if (!isFilteredSync)
                    {
                        if (serverType == -1)
                            command.CommandText = SqlGetSchedulesForCloudProfile;
                        else
                            command.CommandText = SqlGetSchedulesForProfile;
                    }
                    else
                    {
                        command.CommandText = SqlGetSchedules;
                    }
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@parentsyncid", SqlDbType.BigInt).Value = 0;
                    command.Parameters.Add("@server_type", SqlDbType.BigInt).Value = (serverType == -1 ? 0 : serverType);
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        var ordinals = this.GetSchedulerTableOrdinals(dataReader);
                        while (dataReader.Read())
                        {
                            var item = this.GetRelationship(dataReader, ordinals);
                            result.Add(item);
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Reads one row by scheduleid without checking parentsyncid or status, so a profile id or
        /// a status-0 row also comes back, mapped as a Relationship. No match gives null. If
        /// several rows were returned, the loop would keep the last one.
        /// </summary>
        public Relationship GetRelationship(long id)
        {
            Relationship result = null;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetSchedule;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id;
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        var ordinals = this.GetSchedulerTableOrdinals(dataReader);
                        while (dataReader.Read())
                        {
                            result = this.GetRelationship(dataReader, ordinals);
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Validates before any database work: null throws ArgumentNullException, an Id above 0 or
        /// a missing DefaultProfile throws InvalidOperationException. The row is inserted with
        /// parentsyncid 0 through cms_addschedule, and the generated id is written back onto the
        /// same object, which is returned. Objects in relationship.Profiles are not written by this
        /// call; each needs AddProfile.
        /// </summary>
        public Relationship AddRelationship(Relationship relationship)
        {
            if (relationship == (Relationship)null)
                throw new ArgumentNullException("relationship");

            if (relationship.Id > 0)
                throw new InvalidOperationException("Cannot add a relationship that has already been assigned an ID.");

            if (relationship.DefaultProfile == null)
                throw new InvalidOperationException("Cannot add a relationship without default profile data.");

            // ToScheduleInfo may return null. Then @triggeraction carries null and server_type is
            // forced to 0 below, whatever relationship.Type holds.
            ScheduleInfo triggerAction = relationship.DefaultProfile.ToScheduleInfo();
            string triggerActionSerialized = null;
            if (triggerAction != null)
                triggerActionSerialized = LegacyDataParser.GetTriggerAction(triggerAction);

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlAddSchedule;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    SqlParameter outputId = new SqlParameter("@scheduleid", SqlDbType.BigInt);
                    outputId.Direction = ParameterDirection.Output;
                    command.Parameters.Add(outputId);
                    command.Parameters.Add("@parentsyncid", SqlDbType.BigInt).Value = 0;
                    command.Parameters.Add("@schedulename", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(relationship.Name);
                    command.Parameters.Add("@scheduledesc", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(relationship.Description);
                    command.Parameters.Add("@starttime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(relationship.DefaultProfile.Schedule.StartTime);
                    command.Parameters.Add("@utc", SqlDbType.Bit).Value = relationship.DefaultProfile.IsUtc;
                    // The recurrence enum's integer value is sent as the character with that code.
                    // For example, a value of 1 becomes the character U+0001, not the digit '1'.
                    command.Parameters.Add("@triggerinterval", SqlDbType.Char).Value = (char)(int)relationship.DefaultProfile.Schedule.Recurrence;
                    command.Parameters.Add("@triggerfrequency", SqlDbType.VarChar).Value = LegacyDataParser.GetString(relationship.DefaultProfile.Schedule.Frequency);
                    command.Parameters.Add("@triggeraction", SqlDbType.NVarChar, -1).Value = triggerActionSerialized;
                    // The stored server type collapses ProfileType to three values. JallavikCloud
                    // and DatabaseCloud keep their own numbers, and every other type is stored as
                    // SelfHosted. An empty serialized trigger action overrides all of these with
                    // 0.
                    if (string.IsNullOrEmpty(triggerActionSerialized))
                        command.Parameters.Add("@server_type", SqlDbType.TinyInt).Value = 0;
                    else
                        command.Parameters.Add("@server_type", SqlDbType.TinyInt).Value = relationship.Type == ProfileType.JallavikCloud ? (int)ProfileType.JallavikCloud : relationship.Type == ProfileType.DatabaseCloud ? (int)ProfileType.DatabaseCloud : (int)ProfileType.SelfHosted;
                    command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = null; // any Relationship will never have a PackageId so we set the stored proc parameter to null.
                    connection.Open();
                    command.ExecuteNonQuery();
                    // GetInt64 falls back to 0 when the output is null or unusable. An object
                    // returned with Id 0 would be rejected by UpdateRelationship, which requires
                    // an Id of at least 1.
                    relationship.Id = LegacyDataParser.GetInt64(outputId.Value, 0);
                }
            }

            return relationship;
        }

        public void UpdateRelationship(Relationship relationship)
        {
            if (relationship == (Relationship)null)
                throw new ArgumentNullException("relationship");

            if (relationship.Id < 1)
                throw new InvalidOperationException("Cannot update a relationship without a valid ID.");

            if (relationship.DefaultProfile == null)
                throw new InvalidOperationException("Cannot update a relationship without default profile data.");

            // The trigger action is serialized again from DefaultProfile on every update. The
            // stored trigger action therefore always reflects the current DefaultProfile, and it
            // is null when ToScheduleInfo returns null.
            ScheduleInfo triggerAction = relationship.DefaultProfile.ToScheduleInfo();
            string triggerActionSerialized = null;
            if (triggerAction != null)
                triggerActionSerialized = LegacyDataParser.GetTriggerAction(triggerAction);

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlUpdateSchedule;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();

                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = relationship.Id;
                    command.Parameters.Add("@schedulename", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(relationship.Name);
                    command.Parameters.Add("@scheduledesc", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(relationship.Description);
                    command.Parameters.Add("@starttime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(relationship.DefaultProfile.Schedule.StartTime);
                    command.Parameters.Add("@utc", SqlDbType.Bit).Value = relationship.DefaultProfile.IsUtc;
                    command.Parameters.Add("@triggerinterval", SqlDbType.Char).Value = (char)(int)relationship.DefaultProfile.Schedule.Recurrence;
                    command.Parameters.Add("@triggerfrequency", SqlDbType.VarChar).Value = LegacyDataParser.GetString(relationship.DefaultProfile.Schedule.Frequency);
                    command.Parameters.Add("@triggeraction", SqlDbType.NVarChar, -1).Value = triggerActionSerialized;
                    command.Parameters.Add("@lastruntime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(relationship.DefaultProfile.LastFullSync);
                    command.Parameters.Add("@lastrunresult", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(relationship.DefaultProfile.LastRunMessage);
                    command.Parameters.Add("@nextruntime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(relationship.DefaultProfile.Schedule.NextRunTime);
                    // ProfileStatus is sent as its integer value into a tinyint column.
                    // DeleteRelationship relies on status 0 meaning deleted, so setting a status
                    // that maps to 0 here has the same effect.
                    command.Parameters.Add("@status", SqlDbType.TinyInt).Value = (int)relationship.Status;
                    command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = null; // any Relationship will never have a PackageId so we set the stored proc parameter to null.
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Soft delete of this one row: status becomes 0. Child profile rows keep their own status,
        /// and GetRelationship(id) still finds the row afterwards.
        /// </summary>
        public void DeleteRelationship(long id)
        {
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlDeleteSchedule;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id.ToString();
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Lists every child row of the relationship, including rows with status 0. Each row is
        /// mapped with a null trigger action, so GetProfile deserializes that row's own trigger
        /// action. An unknown or childless id gives an empty list, never null.
        /// </summary>
        public System.Collections.Generic.List<Profile> GetProfiles(long relationshipId)
        {
            var result = new List<Profile>();
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetSchedules;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@parentsyncid", SqlDbType.BigInt).Value = relationshipId;
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        var ordinals = this.GetSchedulerTableOrdinals(dataReader);
                        while (dataReader.Read())
                        {
                            result.Add(this.GetProfile(dataReader, ordinals, null));
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Resolves an id that may belong to a profile or a relationship. The first query fetches
        /// the row's parent. If a parent row exists, the id is a profile: the parent is mapped to a
        /// full Relationship, which loads all its profiles, and the one with this id is picked out.
        /// For example, id 7 with parentsyncid 3 loads relationship 3 and returns its profile 7. If
        /// there is no parent row, the id is loaded as a relationship and its DefaultProfile is
        /// returned. Null results when neither path finds it.
        /// </summary>
        public Profile GetProfile(long id)
        {
            Profile result = null;
            Relationship relationship = null;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetScheduleByChild;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id;
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        if (dataReader.Read())
                        {
                            var ordinals = this.GetSchedulerTableOrdinals(dataReader);
                            // Mapping the parent runs GetProfiles on a second connection while
                            // this connection and reader are still open, so one GetProfile call
                            // uses at least two connections at once.
                            relationship = GetRelationship(dataReader, ordinals);
                        }
                    }
                }

                if (relationship == null) // id corresponds to relationship, not profile.
                {
                    relationship = GetRelationship(id);
                    if (relationship != null)
                        result = relationship.DefaultProfile;
                }
                else // id correspondsto profile. Locate profile within relationship.
                {
                    // The result == null condition stops the scan at the first profile whose Id
                    // matches. If the parent was found but none of its loaded profiles has this
                    // id, the method returns null.
                    for (int i = 0; i < relationship.Profiles.Count && result == null; i++)
                    {
                        if (relationship.Profiles[i].Id == id)
                            result = relationship.Profiles[i];
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// The parent relationship must already be saved, because Parent.Id becomes parentsyncid.
        /// An Id above 0 is rejected. A non-empty PackageId is stored so that GetProfile later sets
        /// SynchronizePackage on read; Guid.Empty is stored as null. The generated id is written
        /// back onto the same object.
        /// </summary>
        public Profile AddProfile(Profile profile)
        {
            if (profile.Parent == null)
                throw new InvalidOperationException("Profile cannot be added without a parent relationship.");

            if (profile.Id > 0)
                throw new InvalidOperationException("Cannot add a profile that has already been assigned an ID.");

            ScheduleInfo triggerAction = profile.ToScheduleInfo();
            string triggerActionSerialized = null;
            if (triggerAction != null)
                triggerActionSerialized = LegacyDataParser.GetTriggerAction(triggerAction);

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlAddSchedule;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    SqlParameter outputId = new SqlParameter("@scheduleid", SqlDbType.BigInt);
                    outputId.Direction = ParameterDirection.Output;
                    command.Parameters.Add(outputId);
                    command.Parameters.Add("@parentsyncid", SqlDbType.BigInt).Value = profile.Parent.Id;
                    command.Parameters.Add("@schedulename", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(profile.Name);
                    command.Parameters.Add("@scheduledesc", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(profile.Description);
                    command.Parameters.Add("@starttime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(profile.Schedule.StartTime);
                    command.Parameters.Add("@utc", SqlDbType.Bit).Value = profile.IsUtc;
                    command.Parameters.Add("@triggerinterval", SqlDbType.Char).Value = (char)(int)profile.Schedule.Recurrence;
                    command.Parameters.Add("@triggerfrequency", SqlDbType.VarChar).Value = LegacyDataParser.GetString(profile.Schedule.Frequency);
                    command.Parameters.Add("@triggeraction", SqlDbType.NVarChar, -1).Value = triggerActionSerialized;
                    // The server type collapses the same way as in AddRelationship, here from
                    // profile.Type: cloud types keep their number, others become SelfHosted, and a
                    // profile without serialized trigger action gets 0.
                    if (string.IsNullOrEmpty(triggerActionSerialized))
                        command.Parameters.Add("@server_type", SqlDbType.TinyInt).Value = 0;
                    else
                        command.Parameters.Add("@server_type", SqlDbType.TinyInt).Value = profile.Type == ProfileType.JallavikCloud ? (int)ProfileType.JallavikCloud : profile.Type == ProfileType.DatabaseCloud ? (int)ProfileType.DatabaseCloud : (int)ProfileType.SelfHosted;
                    if (profile.PackageId != Guid.Empty)
                        command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = profile.PackageId;
                    else
                        command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = null;
                    connection.Open();
                    command.ExecuteNonQuery();
                    // Same write-back as AddRelationship: a null or unusable output leaves Id at
                    // 0.
                    profile.Id = LegacyDataParser.GetInt64(outputId.Value, 0);
                }
            }
            return profile;
        }

        /// <summary>
        /// Rewrites the profile row by Id; null throws ArgumentNullException, and an Id below 1 or
        /// a missing Parent throws InvalidOperationException before connecting. As in
        /// UpdateRelationship, server_type is not sent. Unlike UpdateRelationship, the package id
        /// is passed through.
        /// </summary>
        public void UpdateProfile(Profile profile)
        {
            if (profile == null)
                throw new ArgumentNullException("profile");

            if (profile.Id < 1)
                throw new InvalidOperationException("Cannot update a profile without a valid ID.");

            if (profile.Parent == null)
                throw new InvalidOperationException("Cannot update a profile without a parent relationship.");

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlUpdateSchedule;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();

                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = profile.Id;
                    command.Parameters.Add("@schedulename", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(profile.Name);
                    command.Parameters.Add("@scheduledesc", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(profile.Description);
                    command.Parameters.Add("@starttime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(profile.Schedule.StartTime);
                    command.Parameters.Add("@utc", SqlDbType.Bit).Value = profile.IsUtc;
                    command.Parameters.Add("@triggerinterval", SqlDbType.Char).Value = (char)(int)profile.Schedule.Recurrence;
                    command.Parameters.Add("@triggerfrequency", SqlDbType.VarChar).Value = LegacyDataParser.GetString(profile.Schedule.Frequency);
                    
                    // When ToScheduleInfo returns null, the @triggeraction parameter is left off
                    // the call entirely rather than sent with a null value.
                    ScheduleInfo triggerAction = profile.ToScheduleInfo();
                    if (triggerAction != null)
                        command.Parameters.Add("@triggeraction", SqlDbType.NVarChar, -1).Value = LegacyDataParser.GetTriggerAction(triggerAction);

                    command.Parameters.Add("@lastruntime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(profile.LastFullSync);
                    command.Parameters.Add("@lastrunresult", SqlDbType.NVarChar).Value = LegacyDataParser.GetString(profile.LastRunMessage);
                    command.Parameters.Add("@nextruntime", SqlDbType.DateTime).Value = LegacyDataParser.GetDateTime(profile.Schedule.NextRunTime);
                    command.Parameters.Add("@status", SqlDbType.TinyInt).Value = (int)profile.Status;
                    if (profile.PackageId != Guid.Empty)
                        command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = profile.PackageId;
                    else
                        command.Parameters.Add("@p_CmsPackageId", SqlDbType.UniqueIdentifier).Value = null;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Same soft delete as DeleteRelationship: only the row with this id gets status 0, and
        /// other rows are untouched.
        /// </summary>
        public void DeleteProfile(long id)
        {
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlDeleteSchedule;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id.ToString();
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Deletes through the sync_DeleteProfile procedure instead of the status update that
        /// DeleteProfile uses.
        /// </summary>
        private const string SqlDeletePackageProfile = "sync_DeleteProfile";
        public void DeletePackageProfile(long Id)
        {
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlDeletePackageProfile;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add("@p_profileid", SqlDbType.BigInt).Value = Id.ToString();
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }
        /// <summary>
        /// Calls cms_getscheduledesc and maps its result with GetSchedulerTableOrdinals. That
        /// result set must therefore carry all 18 scheduler columns, or GetOrdinal throws
        /// IndexOutOfRangeException. Only the first row counts. An id above 0 is resolved through
        /// GetProfile(long), so a relationship id yields its default profile. No row, or an id of 0
        /// or below, gives null.
        /// </summary>
        private const string SqlIsSyncInProgress = "cms_getscheduledesc";
        public Profile IsSynchronizationInProgress()
        {
            Profile result = null;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlIsSyncInProgress;
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        SchedulerTableOrdinals ordinals = GetSchedulerTableOrdinals(dataReader);
                        if (dataReader.Read())
                        {
                            long id = LegacyDataParser.GetInt64(dataReader[ordinals.IdColumn], -1);
                            if (id > 0)
                            {
                                result = GetProfile(id);
                            }
                        }
                    }
                }
            }

            return result;
        }

        private const string SqlProfileNameExistsById = "SELECT Count(*) As TotalCount FROM scheduler WHERE parentsyncid != 0 and status != 0 and schedulename = @profilename AND scheduleid != @syncId AND (scheduler.parentsyncid = @parentId OR @parentId = -1)";
        /// <summary>
        /// Name check used without an id. The inner join also requires the parent to be an active
        /// top-level row, so profiles under a status-0 relationship are not counted.
        /// </summary>
        private const string SqlProfileNameExists = "SELECT COUNT(*) AS TotalCount FROM scheduler INNER JOIN(SELECT scheduleid FROM scheduler WHERE status != 0 AND parentsyncid = 0 )Relationships ON Relationships.scheduleid = scheduler.parentsyncid WHERE parentsyncid != 0 AND scheduler.status != 0 AND schedulename = @profilename AND (scheduler.parentsyncid = @parentId OR @parentId = -1)";

        /// <summary>
        /// Chooses between the two queries on profileId &gt; 0. For example, name "Nightly" with
        /// profileId 12 and parentId 3 returns true only if some other active profile under
        /// relationship 3 is named "Nightly"; profile 12 itself never counts. With a profileId of 0
        /// or below, no row is excluded, but the parent must be active.
        /// </summary>
        public bool ProfileNameExists(string name, long profileId, long parentId)
        {
            bool result = false;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.Text;

                    if (profileId > 0)
                    {
                        command.CommandText = SqlProfileNameExistsById;
                        command.Parameters.Add("@syncId", SqlDbType.BigInt).Value = profileId;
                    }
                    else
                    {
                        command.CommandText = SqlProfileNameExists;
                    }

                    command.Parameters.Add("@profileName", SqlDbType.NVarChar).Value = name;
                    command.Parameters.Add("@parentId", SqlDbType.BigInt).Value = parentId;
                    connection.Open();

                    // ExecuteScalar returns the count; GetInt32 falls back to 0, which reads as
                    // "no such name".
                    int count = LegacyDataParser.GetInt32(command.ExecuteScalar(), 0);
                    result = count > 0;
                }
            }

            return result;
        }

        /// <summary>
        /// Check for profile name existance
        /// </summary>
        public bool ProfileNameExists(string name, long parentId)
        {
            // -1 is not above 0, so this always takes the join query that also requires an active
            // parent relationship.
            return this.ProfileNameExists(name, -1, parentId);
        }

        /// <summary>
        /// Only scopes with sync switched on are returned. DISTINCT covers all three columns, so
        /// one scope name can appear more than once if its rows differ in scope_table. No rows
        /// gives an empty list.
        /// </summary>
        public System.Collections.Generic.List<ScopeConfiguration> getScopeConfigurations()
        {
            var result = new List<ScopeConfiguration>();
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetAllConfigurations;
                    command.CommandType = CommandType.Text;
                    connection.Open();
                    using (var dataReader = command.ExecuteReader())
                    {
                        while (dataReader.Read())
                        {
                            result.Add(this.GetScopeConfiguration(dataReader));
                        }
                    }
                }
            }

            return result;
        }

        /// <summary>
        /// Looks the scope up by the enum member's name, so the stored scope_name must equal that
        /// name exactly as ToString produces it.
        /// </summary>
        public ScopeConfiguration getScopeConfiguration(SyncDBScope scope)
        {
            return this.getScopeConfiguration(scope.ToString());
        }

        /// <summary>
        /// Returns the first row chosen by SqlGetConfiguration's ordering, or null when no row
        /// qualifies.
        /// </summary>
        public ScopeConfiguration getScopeConfiguration(string scopeSTR)
        {
            ScopeConfiguration result = null;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetConfiguration;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scopename", SqlDbType.NChar).Value = scopeSTR;
                    connection.Open();

                    using (var dataReader = command.ExecuteReader())
                    {
                        if (dataReader.Read())
                        {
                            result = this.GetScopeConfiguration(dataReader);
                        }
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// Null throws ArgumentNullException, and an empty Name throws InvalidOperationException.
        /// The same object is returned unchanged; nothing is read back from the procedure.
        /// </summary>
        public ScopeConfiguration addScopeConfiguration(ScopeConfiguration scope)
        {
            if (scope == (ScopeConfiguration)null)
                throw new ArgumentNullException("profile");

            if (string.IsNullOrEmpty(scope.Name))
                throw new InvalidOperationException("Cannot add a scope without a name");

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlAddConfiguration;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add("@scopename", SqlDbType.NVarChar).Value = scope.Name;
                    // Tables are serialized by LegacyDataParser.serializeStringList.
                    // GetScopeConfiguration reads scope_table back by splitting on commas.
                    command.Parameters.Add("@scopetables", SqlDbType.NVarChar).Value = LegacyDataParser.serializeStringList(scope.Tables);
                    command.Parameters.Add("@scopesyncon", SqlDbType.Bit).Value = LegacyDataParser.GetBool(scope.SyncEnabled, false);
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }

            return scope;
        }

        /// <summary>
        /// Sends exactly what addScopeConfiguration sends to the same procedure; only the guard
        /// messages differ.
        /// </summary>
        public ScopeConfiguration updateScopeConfiguration(ScopeConfiguration scope)
        {
            if (scope == (ScopeConfiguration)null)
                throw new ArgumentNullException("ScopeConfiguration");

            if (string.IsNullOrEmpty(scope.Name))
                throw new InvalidOperationException("Cannot update a scope without a name");

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlUpdateConfiguration;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add("@scopename", SqlDbType.NVarChar).Value = scope.Name;
                    command.Parameters.Add("@scopetables", SqlDbType.NVarChar).Value = LegacyDataParser.serializeStringList(scope.Tables);
                    command.Parameters.Add("@scopesyncon", SqlDbType.Bit).Value = LegacyDataParser.GetBool(scope.SyncEnabled, false);
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }

            return scope;
        }

        public void Update(DbSyncSettings settings)
        {
            if (settings == null)
                throw new ArgumentNullException("settings");

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlUpdateSyncSettings;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add("@syncsettingsid", SqlDbType.BigInt).Value = settings.Id;
                    command.Parameters.Add("@memory_data_cache_size", SqlDbType.Int).Value = settings.MemoryDataCacheSize;
                    command.Parameters.Add("@remote_sql_connection", SqlDbType.TinyInt).Value = settings.RemoteSqlConnection;
                    command.Parameters.Add("@application_tran_size", SqlDbType.BigInt).Value = settings.ApplicationTranscationSize;
                    command.Parameters.Add("@script_encryption", SqlDbType.Bit).Value = settings.ScriptEncryption;
                    command.Parameters.Add("@collision_action", SqlDbType.BigInt).Value = settings.CollisionAction;
                    command.Parameters.Add("@backup_action", SqlDbType.SmallInt).Value = settings.BackUpAction;
                    command.Parameters.Add("@backup_device", SqlDbType.NVarChar).Value = settings.BackUpDevice;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// Never returns null. With no matching profile_id, the fresh DbSyncSettings with its
        /// constructor defaults is returned. Ordinals are resolved only after a row is read, so the
        /// empty case never touches the column names.
        /// </summary>
        public DbSyncSettings GetItem(long id)
        {
            DbSyncSettings settings = new DbSyncSettings();

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetSyncSettings;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@profile_id", SqlDbType.BigInt).Value = id;
                    connection.Open();
                    using (var dataReader = command.ExecuteReader())
                    {
                        if (dataReader.Read())
                        {
                            var ordinals = this.GetSyncSettingsTableOrdinals(dataReader);
                            GetSyncSettings(dataReader, ordinals, settings);
                        }
                    }
                }
            }
            return settings;
        }

        /// <summary>
        /// Builds a backslash path for a folder. Id 0 short-circuits to a backslash followed by 0
        /// without querying. Otherwise the scalar function's string is prefixed with a backslash
        /// and its slashes are converted. For example, "Root/Products" becomes \Root\Products. A
        /// null or empty result gives an empty string.
        /// </summary>
        public string GetFolderPathForID(long folderID)
        {
            string folderPath = "";

            if (folderID == 0)
            {
                folderPath = folderPath + "\\0";
                return folderPath;
            }

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetParentFolderRecursive;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@folderId", SqlDbType.BigInt).Value = folderID;
                    connection.Open();
                    var folderNameList = command.ExecuteScalar() as string;
                    if (folderNameList != null && folderNameList.Length > 0)
                    {
                        folderPath = folderPath + "\\" + folderNameList;
                        folderPath = folderPath.Replace("/", "\\");
                    }
                    
                }
            }

            return folderPath;
        }

        private const string SqlGetParentFoldersRecursiveAsList = "sync_GetParentFolders";
        /// <summary>
        /// Delegates to GetParentFoldersHandler, which uses the connection string named
        /// "Jallavik.DbConnection" rather than LegacySyncConfig.ConnectionString. On failure or
        /// with no records it returns null, not an empty list. Otherwise it returns the records'
        /// parent ids in record order, dropping records whose ParentFolderId is null.
        /// </summary>
        public List<long> GetParentFolderIds(long folderID)
        {
            var qp = new GetParentFoldersParameter()
            {
                FolderId = folderID,
                ConnectionStringName = @"Jallavik.DbConnection"
            };
            var handler = new GetParentFoldersHandler();
            var res = handler.Execute(qp);
            if (res.IsSuccessful() && res.Records != null)
                return res.Records.Where(p => p.ParentFolderId.HasValue).Select(p => p.ParentFolderId.Value).ToList();

            return null;
        }

        private const string SqlGetFolderById = "cms_getfolderbyid";
        /// <summary>
        /// Returns only the first column of the first row of cms_getfolderbyid's result, or an
        /// empty string when that is null.
        /// </summary>
        public string GetFolderName(long folderId)
        {
            string retFolderName = string.Empty;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetFolderById;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add("@folderid", SqlDbType.BigInt).Value = folderId;
                    // The output parameters are declared for the procedure call, but their values
                    // are never read here.
                    command.Parameters.Add("@total", SqlDbType.Int).Direction = ParameterDirection.Output;
                    command.Parameters.Add("@childrenexists", SqlDbType.Bit).Direction = ParameterDirection.Output;
                    connection.Open();
                    retFolderName = LegacyDataParser.GetString(command.ExecuteScalar(), string.Empty);
                }
            }

            return retFolderName;
        }

        /// <summary>
        /// Returns the scalar DuplicateExists result converted with GetBool; a null result counts
        /// as no conflicts.
        /// </summary>
        public bool ConflictsExist()
        {
            bool conflicts = false;

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlConflictsExist;
                    command.CommandType = CommandType.Text;
                    connection.Open();
                    conflicts = LegacyDataParser.GetBool(command.ExecuteScalar(), false);
                }
            }

            return conflicts;
        }

        private const string SqlResolveConflicts = "sync_replicatepostprocess";
        /// <summary>
        /// Passes the resolution mode to sync_replicatepostprocess and reads nothing back.
        /// </summary>
        public void ResolveConflicts(long syncConflictResolutionMode)
        {
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlResolveConflicts;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Clear();
                    command.Parameters.Add("syncConflictResolutionMode", SqlDbType.BigInt).Value = syncConflictResolutionMode;
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        private const string SqlUpdateConflictReview = "update sync_resolve_tbl set reviewed=@reviewed,date_modified=GETUTCDATE() where objectid=@objectid and objecttype=@objecttype";
        /// <summary>
        /// An empty list returns without opening a connection, and a null list throws
        /// NullReferenceException. One connection and one command serve every item, and parameters
        /// are cleared and re-added per item. Each update runs on its own with no transaction, so a
        /// failure partway leaves the earlier items already updated.
        /// </summary>
        public void MarkReviewed(List<ConflictReviewData> reviewData)
        {
            if (reviewData.Count > 0)
            {
                using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandText = SqlUpdateConflictReview;
                        command.CommandType = CommandType.Text;
                        connection.Open();
                        foreach (ConflictReviewData data in reviewData)
                        {
                            command.Parameters.Clear();
                            command.Parameters.Add("@objectid", SqlDbType.BigInt).Value = data.ObjectId;
                            command.Parameters.Add("@objecttype", SqlDbType.SmallInt).Value = (int)data.Type;
                            command.Parameters.Add("@reviewed", SqlDbType.Bit).Value = data.IsReviewed;
                            command.ExecuteNonQuery();
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The unreviewed count from SqlConflictReviewPending goes through GetBool with fallback
        /// false, so a null result counts as nothing pending.
        /// </summary>
        public bool IsConflictReviewPending()
        {
            bool pending = false;

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlConflictReviewPending;
                    command.CommandType = CommandType.Text;
                    connection.Open();
                    pending = LegacyDataParser.GetBool(command.ExecuteScalar(), false);
                }
            }

            return pending;
        }

        private const string SqlGetConflictReview = "cms_getsyncconflictdata";
        /// <summary>
        /// Returns rows of every object type with the requested reviewed flag. Unreadable fields
        /// fall back per row: objectid -1, objectname empty, reviewed false, and type
        /// SyncConflictType.Unknown.
        /// </summary>
        public List<ConflictReviewData> GetConflictReviewData(bool isReviewed)
        {
            List<ConflictReviewData> dataList = new List<ConflictReviewData>();

            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetConflictReview;
                    command.CommandType = CommandType.StoredProcedure;
                    command.Parameters.Add("@objecttype", SqlDbType.SmallInt).Value = -1; // all types are retrieved
                    command.Parameters.Add("@reviewed", SqlDbType.Bit).Value = isReviewed;
                    connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            ConflictReviewData data = new ConflictReviewData();
                            data.ObjectId = LegacyDataParser.GetInt64(reader["objectid"], -1);
                            data.ObjectName = LegacyDataParser.GetString(reader["objectname"], string.Empty);
                            data.IsReviewed = LegacyDataParser.GetBool(reader["reviewed"], false);
                            data.Type = LegacyDataParser.GetSyncConflictType(reader["objecttype"], SyncConflictType.Unknown);
                            dataList.Add(data);
                        }
                    }
                }
            }

            return dataList;
        }

        private const string SqlGetHistoryData = "cms_getallsynclog";
        /// <summary>
        /// Returns every row of cms_getallsynclog mapped by GetSyncHistoryData, which may also
        /// deserialize the row's conflict data. No rows gives an empty list.
        /// </summary>
        public List<SyncHistoryData> GetHistoryData()
        {
            var data = new List<SyncHistoryData>();
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetHistoryData;
                    command.CommandType = CommandType.StoredProcedure;
                    connection.Open();
                    using (var reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            SyncHistoryData item = GetSyncHistoryData(reader);
                            data.Add(item);
                        }
                    }
                }
            }
            return data;
        }


        private const string SqlLoadParallelEntityScopeModel = "sync_LoadParallelEntityScopeModel";
        public void LoadBaseTablesByScopeModel(SyncScopeModel modelToLoad, String entityIdHashKey)
        {
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = System.Data.CommandType.StoredProcedure;
                    command.CommandText = SqlLoadParallelEntityScopeModel;
                    command.Parameters.Add("@p_TargetModel", System.Data.SqlDbType.Int).Value = Convert.ToInt32(modelToLoad.GetHashCode());
                    command.Parameters.Add("@p_EntityIdHashKey", System.Data.SqlDbType.NVarChar).Value = ( entityIdHashKey == null? System.Convert.DBNull : entityIdHashKey);
                    connection.Open();
                    command.ExecuteNonQuery();
                }
            }
        }

        /// <summary>
        /// GetOrdinal throws IndexOutOfRangeException for any absent column, so the reader must
        /// come from a query returning all eight sync_settings columns.
        /// </summary>
        private SyncSettingsTableOrdinals GetSyncSettingsTableOrdinals(IDataReader reader)
        {
            return new SyncSettingsTableOrdinals
            {
                IdColumn = reader.GetOrdinal(SyncSettingsTable.SyncSettingId),
                MemoryDataCacheSizeColumn = reader.GetOrdinal(SyncSettingsTable.MemoryDataCacgeSize),
                RemoteSqlConnectionColumn = reader.GetOrdinal(SyncSettingsTable.RemoteSqlConnection),
                ApplicationTranSizeColumn = reader.GetOrdinal(SyncSettingsTable.ApplicationTranscationSize),
                ScriptEncryptionColumn = reader.GetOrdinal(SyncSettingsTable.ScriptEncryption),
                CollisionActionColumn = reader.GetOrdinal(SyncSettingsTable.CollisionAction),
                BackUpActionColumn = reader.GetOrdinal(SyncSettingsTable.BackUpAction),
                BackUpDeviceColumn = reader.GetOrdinal(SyncSettingsTable.BackUpDevice),
            };
        }

        /// <summary>
        /// Resolves all 18 scheduler columns by name. Every reader passed here must carry each of
        /// them, which SELECT * on scheduler does, or GetOrdinal throws before any row is mapped.
        /// </summary>
        private SchedulerTableOrdinals GetSchedulerTableOrdinals(IDataReader reader)
        {
            return new SchedulerTableOrdinals
            {
                DateCreatedColumn = reader.GetOrdinal(SchedulerTable.DateCreatedColumn),
                DateModifiedColumn = reader.GetOrdinal(SchedulerTable.DateModifiedColumn),
                DescColumn = reader.GetOrdinal(SchedulerTable.DescColumn),
                IdColumn = reader.GetOrdinal(SchedulerTable.IdColumn),
                LastRunResultColumn = reader.GetOrdinal(SchedulerTable.LastRunResultColumn),
                LastRunTimeColumn = reader.GetOrdinal(SchedulerTable.LastRunTimeColumn),
                NameColumn = reader.GetOrdinal(SchedulerTable.NameColumn),
                NextRunTimeColumn = reader.GetOrdinal(SchedulerTable.NextRunTimeColumn),
                ParentIdColumn = reader.GetOrdinal(SchedulerTable.ParentIdColumn),
                StartTimeColumn = reader.GetOrdinal(SchedulerTable.StartTimeColumn),
                StatusColumn = reader.GetOrdinal(SchedulerTable.StatusColumn),
                TriggerActionColumn = reader.GetOrdinal(SchedulerTable.TriggerActionColumn),
                TriggerFrequencyColumn = reader.GetOrdinal(SchedulerTable.TriggerFrequencyColumn),
                TriggerIntervalColumn = reader.GetOrdinal(SchedulerTable.TriggerIntervalColumn),
                UtcColumn = reader.GetOrdinal(SchedulerTable.UtcColumn),
                ServerTypeColumn = reader.GetOrdinal(SchedulerTable.ServerTypeColumn),
                ExternalArgsColumn = reader.GetOrdinal(SchedulerTable.ExternalArgsColumn),
                PackageIdColumn = reader.GetOrdinal(SchedulerTable.PackageIdColumn)
            };
        }

        /// <summary>
        /// Maps the current scheduler row to a Relationship. Base fields come from LoadProfileBase.
        /// Everything else comes from the deserialized trigger action: remote id, folder id, both
        /// site configurations, the default profile, and the child profiles. A row whose trigger
        /// action does not deserialize yields a relationship with no sites and no profiles, with
        /// only base fields and ExternalArgs set.
        /// </summary>
        private Relationship GetRelationship(SqlDataReader reader, SchedulerTableOrdinals ordinals)
        {
            var result = new Relationship();

            LoadProfileBase(reader, ordinals, result);

            // The trigger action is deserialized once here and handed to GetProfile below, so the
            // default profile does not parse it a second time.
            ScheduleInfo triggerActionDeserialized = LegacyDataParser.GetTriggerAction(reader[ordinals.TriggerActionColumn]);

            if (triggerActionDeserialized != null)
            {
                if (!string.IsNullOrEmpty(triggerActionDeserialized.RemoteScheduleId))
                {
                    // Convert.ToInt64 throws FormatException when this string is not numeric; only
                    // null or empty strings are skipped.
                    result.RemoteRelationshipId = Convert.ToInt64(triggerActionDeserialized.RemoteScheduleId);
                }

                if (!string.IsNullOrEmpty(triggerActionDeserialized.MultiSiteFolderId))
                {
                    result.MultiSiteFolderId = Convert.ToInt64(triggerActionDeserialized.MultiSiteFolderId);
                }

                result.LocalSite = new SiteConfiguration();

                // Missing local addresses default to this machine's host name. This changes the
                // deserialized object itself, which is then passed on to the default profile.
                if (triggerActionDeserialized.LocalSiteConfigData.LocalAddress == null) 
                {
                    triggerActionDeserialized.LocalSiteConfigData.LocalAddress = ServiceConfiguration.GetHostName();
                }

                if (triggerActionDeserialized.LocalSiteConfigData.LocalSiteAddress == null)
                {
                    triggerActionDeserialized.LocalSiteConfigData.LocalSiteAddress = ServiceConfiguration.GetHostName();
                }

                result.LocalSite.Address = triggerActionDeserialized.LocalSiteConfigData.LocalAddress;
                result.LocalSite.AssetLibraryPath = triggerActionDeserialized.LocalSiteConfigData.AssetLibraryPath;
                result.LocalSite.AssetsPath = triggerActionDeserialized.LocalSiteConfigData.AssetsPath;
                result.LocalSite.ConnectionString = triggerActionDeserialized.LocalSite;
                result.LocalSite.PrivateAssetsPath = triggerActionDeserialized.LocalSiteConfigData.PrivateAssetsPath;
                result.LocalSite.ServiceEndpoint = triggerActionDeserialized.SiteUrl;
                result.LocalSite.SiteAddress = triggerActionDeserialized.LocalSiteConfigData.LocalSiteAddress;
                result.LocalSite.SitePath = triggerActionDeserialized.LocalSiteConfigData.SitePath;
                result.LocalSite.SiteUrl = triggerActionDeserialized.LocalSiteConfigData.WebSitePath;
                result.LocalSite.UploadedFilesPath = triggerActionDeserialized.LocalSiteConfigData.UploadedFilesPath;
                result.LocalSite.UploadedImagesPath = triggerActionDeserialized.LocalSiteConfigData.UploadedImagesPath;
                result.LocalSite.WorkareaPath = triggerActionDeserialized.LocalSiteConfigData.WorkareaPath;

                result.RemoteSite = new SiteConfiguration();
                result.RemoteSite.Address = triggerActionDeserialized.RemoteSiteConfigData.RemoteAddress;
                result.RemoteSite.AssetLibraryPath = triggerActionDeserialized.RemoteSiteConfigData.AssetLibraryPath;
                result.RemoteSite.AssetsPath = triggerActionDeserialized.RemoteSiteConfigData.AssetsPath;
                result.RemoteSite.ConnectionString = triggerActionDeserialized.RemoteSite;
                result.RemoteSite.PrivateAssetsPath = triggerActionDeserialized.RemoteSiteConfigData.PrivateAssetsPath;
                result.RemoteSite.ServiceEndpoint = triggerActionDeserialized.RemoteUrl;
                result.RemoteSite.SitePath = triggerActionDeserialized.RemoteSiteConfigData.SitePath;
                result.RemoteSite.SiteUrl = triggerActionDeserialized.RemoteSiteConfigData.WebSitePath;
                result.RemoteSite.UploadedFilesPath = triggerActionDeserialized.RemoteSiteConfigData.UploadedFilesPath;
                result.RemoteSite.UploadedImagesPath = triggerActionDeserialized.RemoteSiteConfigData.UploadedImagesPath;
                result.RemoteSite.WorkareaPath = triggerActionDeserialized.RemoteSiteConfigData.WorkareaPath;
                // The default profile is built from this same row, using the already-deserialized
                // trigger action, and added with the second argument true.
                result.AddProfile(this.GetProfile(reader, ordinals, triggerActionDeserialized), true);

                // GetProfiles opens its own connection for each relationship. Loading N
                // relationships therefore issues N + 1 queries in all, and each child profile
                // deserializes its own trigger action.
                List<Profile> profiles = GetProfiles(result.Id);
                foreach (var profile in profiles)
                {
                    result.AddProfile(profile);
                }
            }
            // DBNull becomes an empty string here, whereas GetProfile maps the same column to null
            // through GetString.
            result.ExternalArgs = (!System.DBNull.Value.Equals(reader[ordinals.ExternalArgsColumn])) ? Convert.ToString(reader[ordinals.ExternalArgsColumn]) : "";
            return result;
        }

        /// <summary>
        /// Updates the row and every row whose parent it is, through SqlSetExternalArgs.
        /// </summary>
        public void SetExternalArgs(long id, string externalArgs)
        {
            try
            {
                using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = SqlSetExternalArgs;
                        command.Parameters.Add("@external_args", SqlDbType.NVarChar).Value = externalArgs;
                        command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id;
                        connection.Open();
                        command.ExecuteNonQuery();

                    }

                }
            }
            catch
            {
                // Rethrows the caught exception unchanged with its original stack trace.
                throw;
            }
        }

        /// <summary>
        /// Convert.ToString turns both a missing row (null) and a null column (DBNull) into an
        /// empty string, so callers cannot tell these apart from a stored empty value.
        /// </summary>
        public string GetExternalArgs(long id)
        {
            string retVal = string.Empty;
            try
            {
                using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
                {
                    using (var command = connection.CreateCommand())
                    {
                        command.CommandType = CommandType.Text;
                        command.CommandText = SqlGetExternalArgs;
                        command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = id;
                        connection.Open();
                        retVal = Convert.ToString(command.ExecuteScalar());
                    }
                }
            }
            catch
            {
                throw;
            }
            return retVal;
        }

        /// <summary>
        /// Maps the current scheduler row to a Profile. Base fields, schedule and package come from
        /// the columns. Conflict policy, direction, filters, sync flags and scopes come from the
        /// trigger action. That action is taken from the argument when given, otherwise it is
        /// deserialized from the row. If it cannot be obtained, those parts stay at the Profile
        /// defaults.
        /// </summary>
        public Profile GetProfile(IDataReader reader, SchedulerTableOrdinals ordinals, ScheduleInfo triggerAction)
        {
            var profile = new Profile();
            LoadProfileBase(reader, ordinals, profile);
            profile.LastFullSync = LegacyDataParser.GetDateTime(reader[ordinals.LastRunTimeColumn], DateTime.MinValue);
            profile.LastRunMessage = LegacyDataParser.GetString(reader[ordinals.LastRunResultColumn], null);
            // Builds the Schedule from the same row; see GetSchedule for the Daily fallback.
            profile.Schedule = this.GetSchedule(reader, ordinals);
            profile.PackageId = LegacyDataParser.GetGuid(reader[ordinals.PackageIdColumn]);
            // any profile with a package GUID will have SynchronizePackage set.
            if (profile.PackageId != Guid.Empty)
            {
                profile.SynchronizePackage = true;
            }
            profile.ExternalArgs = LegacyDataParser.GetString(reader[ordinals.ExternalArgsColumn], null);

            // GetProfiles passes null and relies on this branch. GetRelationship passes the action
            // it already deserialized.
            if (triggerAction == null)
            {
                triggerAction = LegacyDataParser.GetTriggerAction(reader[ordinals.TriggerActionColumn]);
            }
            if (triggerAction != null)
            {
                profile.ConflictResolution = LegacyDataParser.ConvertConflictResolutionPolicy(triggerAction.ConflictPolicy);
                profile.Direction = LegacyDataParser.ConvertSyncDirection(triggerAction.SyncDirection);
                // Filters is replaced with a fresh Filter whenever a trigger action exists, even
                // if neither list below is present.
                profile.Filters = new Filter();
                if (triggerAction.Files != null && !string.IsNullOrEmpty(triggerAction.Files.Value))
                {
                    // The filter type is taken from the first list that sets it. If Files already
                    // set a type, the Directories list below does not overwrite it.
                    if (profile.Filters.Type == FilterType.None)
                    {
                        profile.Filters.Type = LegacyDataParser.ConvertFilterType(triggerAction.Files.filter);
                    }

                    // Entries are split on commas with empty ones dropped but not trimmed. For
                    // example, "a.txt,,b.txt" gives two files, while "a.txt, b.txt" keeps the
                    // leading space on " b.txt".
                    var files = triggerAction.Files.Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                    profile.Filters.Files = new List<string>();
                    foreach (var file in files)
                    {
                        profile.Filters.Files.Add(file);
                    }
                }
                if (triggerAction.Directories != null && !string.IsNullOrEmpty(triggerAction.Directories.Value))
                {
                    if (profile.Filters.Type == FilterType.None)
                    {
                        profile.Filters.Type = LegacyDataParser.ConvertFilterType(triggerAction.Directories.filter);
                    }

                    // Same splitting rule as the file list: empty entries are dropped, and
                    // surrounding spaces are kept.
                    var directories = triggerAction.Directories.Value.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries);
                    profile.Filters.Directories = new List<string>();
                    foreach (var directory in directories)
                    {
                        profile.Filters.Directories.Add(directory);
                    }
                }
                if (triggerAction.SyncItems != null)
                {
                    foreach (ScheduleInfoItem item in triggerAction.SyncItems)
                    {
                        if (!string.IsNullOrEmpty(item.Value))
                        {
                            // Matching ignores case because of ToLower. Values that match no case
                            // are skipped silently, and repeated values only set the same flag
                            // again.
                            switch (item.Value.ToLower())
                            {
                                case "database":
                                    profile.SynchronizeDatabase = true;
                                    break;
                                case "templates":
                                    bool syncBinaries = false;
                                    if (!string.IsNullOrEmpty(item.syncbin))
                                    {
                                        // Binaries follow syncbin. "True" or "true" parses to
                                        // true, while an empty or unparsable value leaves false.
                                        bool.TryParse(item.syncbin, out syncBinaries);
                                    }

                                    profile.SynchronizeTemplates = true;
                                    profile.SynchronizeBinaries = syncBinaries;
                                    break;
                                case "workarea":
                                    profile.SynchronizeWorkarea = true;
                                    break;
                                case "assets":
                                    profile.SynchronizeAssets = true;
                                    break;
                                case "privateassets":
                                    profile.SynchronizePrivateAssets = true;
                                    break;
                                case "uploadedimages":
                                    profile.SynchronizeUploadedImages = true;
                                    break;
                                case "uploadedfiles":
                                    profile.SynchronizeUploadedFiles = true;
                                    break;
                            }
                        }
                    }
                }

                // Only the exact string "True" counts; "true" or "TRUE" leaves syncDatabase false.
                bool syncDatabase = triggerAction.HasExtendedValue == "True";
                // When database sync is on and no usable extended list applies, all four
                // asset-style flags are switched on. For example, SyncItems of "database" with
                // HasExtendedValue "False" turns on assets, private assets, uploaded images and
                // uploaded files. With "True" and a list holding only "assets", the else branch
                // turns on assets alone. With "True" and a list but no "database" item, the else
                // branch still runs and sets the listed flags.
                if ((triggerAction.ExtendedSyncItems == null && profile.SynchronizeDatabase) || (!syncDatabase && profile.SynchronizeDatabase))
                {
                    profile.SynchronizeAssets = true;
                    profile.SynchronizePrivateAssets = true;
                    profile.SynchronizeUploadedImages = true;
                    profile.SynchronizeUploadedFiles = true;
                }
                else if (syncDatabase && triggerAction.ExtendedSyncItems != null)
                {
                    // This branch is reached only with syncDatabase true and ExtendedSyncItems
                    // not null.
                    foreach (ScheduleInfoItem item in triggerAction.ExtendedSyncItems)
                    {
                        if (!string.IsNullOrEmpty(item.Value))
                        {
                            // Only the four asset-style names count here. Other values, "database"
                            // included, are ignored.
                            switch (item.Value.ToLower())
                            {
                                case "assets":
                                    profile.SynchronizeAssets = true;
                                    break;
                                case "privateassets":
                                    profile.SynchronizePrivateAssets = true;
                                    break;
                                case "uploadedimages":
                                    profile.SynchronizeUploadedImages = true;
                                    break;
                                case "uploadedfiles":
                                    profile.SynchronizeUploadedFiles = true;
                                    break;
                            }
                        }
                    }
                }

                // Scope is replaced with a new list only when ScopeItems exists; otherwise it
                // keeps whatever a new Profile starts with.
                if (triggerAction.ScopeItems != null)
                {
                    profile.Scope = new List<SyncDBScope>();
                    foreach (ScheduleInfoScopeItem item in triggerAction.ScopeItems)
                    {
                        SyncDBScope scope;
                        // Enum.TryParse here is case-sensitive, and names it cannot parse are
                        // skipped without error.
                        if (Enum.TryParse<SyncDBScope>(item.Value, out scope))
                        {
                            // UGC is kept out of the Scope list and recorded as its own flag.
                            if (scope == SyncDBScope.UGC)
                            {
                                profile.SynchronizeUGC = true;
                            }
                            else
                            {
                                profile.Scope.Add(scope);
                            }
                        }
                    }
                }
            }

            return profile;
        }

        private const string SqlIsStaged = "set @staged =0;if(not exists(select name from sysobjects where (name='scope_info') and (type='u'))) select @staged=0 else select @staged=1 from scope_info;select @staged ;";
        public bool IsStaged()
        {
            bool isStaged;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandType = CommandType.Text;
                    command.CommandText = SqlIsStaged;
                    // Declared as output so the batch can assign to @staged and its final value
                    // can be read after ExecuteNonQuery.
                    command.Parameters.Add("@staged", SqlDbType.Bit).Direction = ParameterDirection.Output;
                    connection.Open();
                    command.ExecuteNonQuery();
                    isStaged = LegacyDataParser.GetBool(command.Parameters["@staged"].Value, false);
                }
            }

            return isStaged;
        }

        /// <summary>
        /// A missing row and a null nextruntime both return DateTime.MinValue, so callers should
        /// treat that value as "no next run".
        /// </summary>
        public DateTime GetNextRunTime(long profileId)
        {
            DateTime runTime;
            using (var connection = new SqlConnection(LegacySyncConfig.ConnectionString))
            {
                using (var command = connection.CreateCommand())
                {
                    command.CommandText = SqlGetNextRunTime;
                    command.CommandType = CommandType.Text;
                    command.Parameters.Add("@scheduleid", SqlDbType.BigInt).Value = profileId;
                    connection.Open();
                    runTime = LegacyDataParser.GetDateTime(command.ExecuteScalar(), DateTime.MinValue);
                }
            }
            return runTime;
        }

        /// <summary>
        /// The interval column picks the Schedule subtype through ScheduleFactory.Create, falling
        /// back to Daily when the value cannot be read. Start time, frequency and next run time are
        /// then copied, with DateTime.MinValue and null as fallbacks.
        /// </summary>
        public Schedule GetSchedule(IDataReader reader, SchedulerTableOrdinals ordinals)
        {
            Schedule schedule = null;
            ScheduleInterval triggerInterval = LegacyDataParser.GetScheduleInterval(reader[ordinals.TriggerIntervalColumn], ScheduleInterval.Daily);
            schedule = ScheduleFactory.Create(triggerInterval);
            schedule.StartTime = LegacyDataParser.GetDateTime(reader[ordinals.StartTimeColumn], DateTime.MinValue);
            schedule.Frequency = LegacyDataParser.GetString(reader[ordinals.TriggerFrequencyColumn], null);
            schedule.NextRunTime = LegacyDataParser.GetDateTime(reader[ordinals.NextRunTimeColumn], DateTime.MinValue);

            return schedule;
        }

        /// <summary>
        /// Fills the fields shared by Relationship and Profile through their ProfileBase type.
        /// Unreadable ids become -1, status falls back to Enabled, and server type falls back to
        /// SelfHosted.
        /// </summary>
        private static void LoadProfileBase(IDataReader reader, SchedulerTableOrdinals ordinals, ProfileBase profile)
        {
            profile.DateCreated = LegacyDataParser.GetDateTime(reader[ordinals.DateCreatedColumn], new DateTime());
            profile.DateModified = LegacyDataParser.GetDateTime(reader[ordinals.DateModifiedColumn], new DateTime());
            profile.Description = LegacyDataParser.GetString(reader[ordinals.DescColumn], null);
            profile.Id = LegacyDataParser.GetInt64(reader[ordinals.IdColumn], -1);
            profile.Name = LegacyDataParser.GetString(reader[ordinals.NameColumn], null);
            profile.ParentId = LegacyDataParser.GetInt64(reader[ordinals.ParentIdColumn], -1);
            profile.Status = LegacyDataParser.GetProfileStatus(reader[ordinals.StatusColumn], ProfileStatus.Enabled);
            profile.Type = LegacyDataParser.GetProfileType(reader[ordinals.ServerTypeColumn], ProfileType.SelfHosted);
        }

        /// <summary>
        /// Maps one row of cms_getallsynclog by column name, so that procedure must return every
        /// name read here. Missing counts fall back to 0 and ids to -1. Missing dates fall back to
        /// DateTime.UtcNow at the moment of reading, so the same row can show different fallback
        /// times on each call.
        /// </summary>
        private SyncHistoryData GetSyncHistoryData(IDataReader reader)
        {
            var history = new SyncHistoryData();
            history.LogId = LegacyDataParser.GetInt32(reader["sync_log_id"], -1);
            history.AppliedChanges = LegacyDataParser.GetInt32(reader["sync_changes_applied"], 0);
            history.SkippedChanges = LegacyDataParser.GetInt32(reader["sync_changes_failed"], 0);
            history.TotalChanges = LegacyDataParser.GetInt32(reader["sync_changes_total"], 0);
            history.SyncType = LegacyDataParser.GetString(reader["sync_provider_type"], string.Empty);
            history.SyncDate = LegacyDataParser.GetDateTime(reader["date_created"], DateTime.UtcNow);
            history.SyncStartTime = LegacyDataParser.GetDateTime(reader["sync_start_time"], DateTime.UtcNow);
            history.SyncEndTime = LegacyDataParser.GetDateTime(reader["sync_end_time"], DateTime.UtcNow);
            history.UserId = LegacyDataParser.GetInt64(reader["sync_user_id"], -1);
            history.SyncScopePosition = LegacyDataParser.GetInt32(reader["sync_scope_position"], -1);
            history.SyncScopeId = LegacyDataParser.GetString(reader["sync_scope_id"], string.Empty);
            // A null sync_scope_conflict gives an empty string.
            var scopeConflictBytes = reader["sync_scope_conflict"] as byte[];
            history.SyncScopeConflict = scopeConflictBytes != null ? Encoding.UTF8.GetString(scopeConflictBytes) : string.Empty;
            history.SyncDirection = LegacyDataParser.GetInt32(reader["sync_scope_direction"], -1);
            history.ProfileId = LegacyDataParser.GetInt64(reader["sync_profile_id"], -1);
            long parentid = LegacyDataParser.GetInt64(reader["parentsyncid"], -1);
            string scheduleName = LegacyDataParser.GetString(reader["schedulename"], string.Empty);
            // A parent id of 0 marks a relationship row. Its schedulename is parsed as connection
            // information, and the database name from it is shown instead of the raw name.
            if (parentid == 0)
            {
                ConnectionInfo connectionInfo = new ConnectionInfo(scheduleName);
                scheduleName = connectionInfo.DatabaseName;
            }

            if (!string.IsNullOrEmpty(history.SyncScopeConflict))
            {
                // Conflict data is deserialized only when the decoded text is non-empty, so an
                // empty column leaves ConflictData at its default.
                history.ConflictData = Serializer.Deserialize<ConflictRowList>(history.SyncScopeConflict);
            }
            history.ProfileName = scheduleName;
            return history;
        }

        /// <summary>
        /// Splits scope_table on commas without dropping empty entries. For example, "a,,b" yields
        /// three tables, the middle one empty, while an empty or null column gives an empty list.
        /// Description is always set to an empty string because the scope queries do not select it.
        /// </summary>
        private ScopeConfiguration GetScopeConfiguration(IDataReader reader)
        {
            ScopeConfiguration scope = new ScopeConfiguration();
            scope.Name = LegacyDataParser.GetString(reader["scope_name"], string.Empty);
            string csScopeTable = LegacyDataParser.GetString(reader["scope_table"], string.Empty);
            if (!string.IsNullOrEmpty(csScopeTable))
            {
                string[] tableArr = csScopeTable.Split(',');
                scope.Tables = new List<string>(tableArr);
            }
            else
            {
                scope.Tables = new List<string>();
            }

            scope.Description = string.Empty;
            scope.SyncEnabled = LegacyDataParser.GetBool(reader["scope_sync_on"], false);
            return scope;
        }

        /// <summary>
        /// Copies one sync_settings row into the caller's object. profile_id becomes Id, and each
        /// unreadable field takes the fallback given beside it.
        /// </summary>
        private static void GetSyncSettings(IDataReader reader, SyncSettingsTableOrdinals ordinals, DbSyncSettings settings)
        {
            settings.Id = LegacyDataParser.GetInt64(reader[ordinals.IdColumn], 0);
            settings.MemoryDataCacheSize = LegacyDataParser.GetInt32(reader[ordinals.MemoryDataCacheSizeColumn], 0);
            // The fallback byte 2 is cast straight to the SqlConnection enum, so a null column
            // yields the member whose value is 2.
            settings.RemoteSqlConnection = (DbSyncSettingsBase.SqlConnection)LegacyDataParser.GetByte(reader[ordinals.RemoteSqlConnectionColumn], (byte)2);
            settings.ApplicationTranscationSize = LegacyDataParser.GetInt64(reader[ordinals.ApplicationTranSizeColumn], 0);
            settings.ScriptEncryption = LegacyDataParser.GetBool(reader[ordinals.ScriptEncryptionColumn], false);
            settings.CollisionAction = LegacyDataParser.GetInt64(reader[ordinals.CollisionActionColumn], 0);
            settings.BackUpAction = LegacyDataParser.GetByte(reader[ordinals.BackUpActionColumn], (byte)0);
            settings.BackUpDevice = LegacyDataParser.GetString(reader[ordinals.BackUpDeviceColumn], null);
        }
    }
}
