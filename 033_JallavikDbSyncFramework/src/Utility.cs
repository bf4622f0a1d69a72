/*
 * Static helpers used while setting up a database sync between a local and a remote SQL Server
 * endpoint. GetConnectionMode resolves how the two ends connect and yields a display string for
 * each. ValidateServer checks the two ends' server data against each other and throws one
 * exception listing every mismatch. GetDirectionOrder and the policy mappers translate this
 * program's enums into Microsoft.Synchronization values, while the ScriptType properties return
 * fixed script lists. The methods share no state and each works only from its arguments.
 */
using System;
using System.Text;
using System.Collections.Generic;
using System.Data.SqlClient;

using Jallavik.FileSync.Common;
using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Enum;

using Microsoft.Synchronization;
namespace Jallavik.DbSync.Framework
{
    internal static class Utility
    {
        /// <summary>
        /// Get connection mode
        /// </summary>
        /// <param name="request"></param>
        /// <param name="configData"></param>
        /// <param name="localPosition"></param>
        /// <param name="remotePosition"></param>
        /// <returns></returns>
        internal static ConnectionMode GetConnectionMode(DataSyncRequest request, ConfigurationData configData, out string localPosition, out string remotePosition)
        {
            string localDataSource = string.Empty;
            string remoteDataSource = string.Empty;
            // The out parameters are set to empty strings first so they hold a value even when
            // parsing a connection string throws and the catch below takes over.
            localPosition = remotePosition = "";

            // A configured mode other than Auto is returned unchanged, but the blocks below still
            // run to fill in both position strings.
            ConnectionMode value = configData.ConnectionMode;
            try
            {
                // Constructing the connection only parses the connection string to read DataSource
                // and Database; it is never opened, so the local end is not contacted.
                using (SqlConnection sqlConnection = new SqlConnection(request.LocalConnectionString))
                {
                    localDataSource = sqlConnection.DataSource.ToLower();
                    localPosition = string.Format(DataMessageResource.ServerPositionWithName, sqlConnection.DataSource, sqlConnection.Database);
                }

                using (SqlConnection sqlConnection = new SqlConnection(request.RemoteConnectionString))
                {
                    remoteDataSource = sqlConnection.DataSource.ToLower();
                    remotePosition = string.Format(DataMessageResource.ServerPositionWithName, sqlConnection.DataSource, sqlConnection.Database);
                }

                // Auto starts from TwoTierOffline and is raised to TwoTierOnline only if one of
                // the tests below succeeds.
                if (value == ConnectionMode.Auto)
                {
                    value = ConnectionMode.TwoTierOffline;
                    // A remote host containing database.windows.net (Azure SQL Database) is judged
                    // by name alone, without connecting: the mode is online only when the local
                    // host is one too. Example: remote x.database.windows.net with local localhost
                    // gives TwoTierOffline.
                    if (remoteDataSource.ToLower().Contains("database.windows.net"))
                    {
                        if (localDataSource.ToLower().Contains("database.windows.net"))
                        {
                            value = ConnectionMode.TwoTierOnline;
                        }
                        else
                        {
                            value = ConnectionMode.TwoTierOffline;
                        }
                    }
                    else
                    {
                        // For any other remote host the mode is decided by opening the connection
                        // and running select 1; success gives TwoTierOnline, while any failure is
                        // logged and leaves TwoTierOffline.
                        using (SqlConnection remoteConn = new SqlConnection(request.RemoteConnectionString))
                        {
                            try
                            {
                                using (SqlCommand remoteCmd = new SqlCommand("select 1", remoteConn))
                                {
                                    remoteConn.Open();
                                    remoteCmd.ExecuteNonQuery();
                                }
                                value = ConnectionMode.TwoTierOnline;
                            }
                            catch (Exception error)
                            {
                                ConsoleWriter.WriteLine(error);
                            }
                        }
                    }
                }
            }
            catch (Exception e)
            {
                // Any other exception, such as a malformed connection string, is logged and the
                // mode computed so far is returned, with position strings that may still be empty.
                ConsoleWriter.WriteLine(e);
            }
            return value;
        }

        /// <summary>
        /// Get Conflict Resolution Policy
        /// </summary>
        /// <param name="c"></param>
        /// <returns></returns>
        internal static ConflictResolutionPolicy GetResolutionPolicy(ConflictPolicy c)
        {
            // AppHandledConflict and any unlisted value fall through to ApplicationDefined.
            switch (c)
            {
                case ConflictPolicy.ServerWins:
                    return ConflictResolutionPolicy.SourceWins;
                case ConflictPolicy.ClientWins:
                    return ConflictResolutionPolicy.DestinationWins;
                case ConflictPolicy.AppHandledConflict:
                default:
                    return ConflictResolutionPolicy.ApplicationDefined;
            }
        }

        /// <summary>
        /// Get Sync Conflict Action
        /// </summary>
        /// <param name="c"></param>
        /// <returns></returns>
        internal static ConflictResolutionAction GetConflictAction(ConflictAction c)
        {
            // Only Stop maps to DestinationWins; Continue and any unlisted value give SourceWins.
            switch (c)
            {
                case ConflictAction.Stop:
                    return ConflictResolutionAction.DestinationWins;
                case ConflictAction.Continue:
                default:
                    return ConflictResolutionAction.SourceWins;
            }
        }

        /// <summary>
        /// Get jallavik sync order
        /// </summary>
        /// <param name="syncDirection"></param>
        /// <param name="request"></param>
        /// <param name="currentScope"></param>
        /// <param name="isFirstSync"></param>
        /// <returns></returns>
        internal static SyncDirectionOrder GetDirectionOrder(Direction syncDirection, DataSyncRequest request, string currentScope, bool isFirstSync = false)
        {
            DebugWriter.WriteLine("dbsync", "********************************************************");
            DebugWriter.MarkMethodEntry("dbsync");

            SyncDirectionOrder value = SyncDirectionOrder.Upload;
            switch (syncDirection)
            {
                case Direction.Down:
                    // On a first sync where the helper reports false for this scope and site
                    // version, and the provider is ModelAndContentAndFolder or ModelOnly, the
                    // order narrows to Upload; in every other case Down gives UploadAndDownload.
                    if (isFirstSync && !ScopeActionManager.IsPrimaryScopeInModelOutsideMasterModel(currentScope, request.LocalSiteVersion))
                    {
                        // The cast to SyncSessionParam is evaluated only on this first-sync path,
                        // so a request of another type throws InvalidCastException here and
                        // nowhere else in the method.
                        if (((SyncSessionParam)request).SyncScopeProvider == SyncScopeProvider.ModelAndContentAndFolder || ((SyncSessionParam)request).SyncScopeProvider == SyncScopeProvider.ModelOnly)
                        {
                            DebugWriter.WriteLine("dbsync", "isFirstSync=TRUE and NOT Master Scope Model and NOT Content/ Folder Sync.");
                            value = SyncDirectionOrder.Upload;
                            // This break leaves the switch, skipping the UploadAndDownload
                            // assignment below.
                            break;
                        }
                    }
                    value = SyncDirectionOrder.UploadAndDownload;
                    break;
                case Direction.Up:
                    // Mirrors the Down case: the same first-sync condition narrows the order to
                    // Download, otherwise Up gives DownloadAndUpload.
                    if (isFirstSync && !ScopeActionManager.IsPrimaryScopeInModelOutsideMasterModel(currentScope, request.LocalSiteVersion))
                    {
                        if (((SyncSessionParam)request).SyncScopeProvider == SyncScopeProvider.ModelAndContentAndFolder || ((SyncSessionParam)request).SyncScopeProvider == SyncScopeProvider.ModelOnly)
                        {
                            DebugWriter.WriteLine("dbsync", "isFirstSync=TRUE and NOT Master Scope Model and NOT Content/ Folder Sync.");
                            value = SyncDirectionOrder.Download;
                            break;
                        }
                    }
                    value = SyncDirectionOrder.DownloadAndUpload;
                    break;
                // Bi maps to Download only, and any unlisted direction maps to Upload.
                case Direction.Bi:
                    value = SyncDirectionOrder.Download;
                    break;
                default:
                    value = SyncDirectionOrder.Upload;
                    break;
            }
            DebugWriter.WriteLine("dbsync", string.Format("The DB sync direction order will be: {0}", value));
            DebugWriter.WriteLine("dbsync", "********************************************************");
            return value;
        }

        /// <summary>
        /// Verify Origin, Destination Server
        /// </summary>
        /// <param name="localServerInfo"></param>
        /// <param name="remoteServerInfo"></param>
        /// <param name="dataVersion"></param>
        /// <param name="provider"></param>
        internal static void ValidateServer(SyncServerData localServerInfo, SyncServerData remoteServerInfo, string dataVersion, SyncScopeProvider provider)
        {
            // Every check runs and appends to one builder, so a single exception reports every
            // problem found rather than just the first.
            StringBuilder stringBuilder = new StringBuilder();
            // A null or empty CMSVersion on either side adds a message here but does not stop the
            // checks. The later comparisons treat a null CMSVersion as an empty string.
            if (string.IsNullOrEmpty(localServerInfo.CMSVersion) || string.IsNullOrEmpty(remoteServerInfo.CMSVersion) || localServerInfo.CMSVersion.ToLower() != remoteServerInfo.CMSVersion.ToLower())
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidSiteVersion, localServerInfo.CMSVersion, remoteServerInfo.CMSVersion));
            }

            // Both ProductVersion values and dataVersion are lowered without a null check, so each
            // must be non-null. When both product versions match and dataVersion differs from
            // them, both CMS versions must equal dataVersion. Example: product 8.5 on both ends,
            // dataVersion 8.6, CMS versions 8.6 and 8.5 gives InvalidSyncRequestVersion.
            if (localServerInfo.ProductVersion.ToLower() == remoteServerInfo.ProductVersion.ToLower() && dataVersion.ToLower() != localServerInfo.ProductVersion.ToLower())
            {
                if ((localServerInfo.CMSVersion ?? string.Empty).ToLower() != dataVersion.ToLower() || (remoteServerInfo.CMSVersion ?? string.Empty).ToLower() != dataVersion.ToLower())
                {
                    stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidSyncRequestVersion, localServerInfo.ProductVersion, remoteServerInfo.ProductVersion, localServerInfo.CMSVersion, remoteServerInfo.CMSVersion, dataVersion));
                }
            }
            else if ((localServerInfo.CMSVersion ?? string.Empty).ToLower() != localServerInfo.ProductVersion.ToLower() || (remoteServerInfo.CMSVersion ?? string.Empty).ToLower() != remoteServerInfo.ProductVersion.ToLower())
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidReleaseVersion, localServerInfo.ProductVersion, remoteServerInfo.ProductVersion, localServerInfo.CMSVersion, remoteServerInfo.CMSVersion));
            }
            if (!string.IsNullOrEmpty(localServerInfo.Error) || !string.IsNullOrEmpty(remoteServerInfo.Error))
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidConnection, localServerInfo.Error, remoteServerInfo.Error));
            }

            // Both ends reporting the same DatabaseGuid means they point at one database, which is
            // rejected.
            if (localServerInfo.DatabaseGuid == remoteServerInfo.DatabaseGuid)
            {
                stringBuilder.AppendLine(DataMessageResource.InvalidDatabase);
            }

            // Both database versions must pass IsValidDbVersion, so an unparsable version string
            // also produces this message.
            if (!IsValidDbVersion(localServerInfo.DatabaseVersion) || !IsValidDbVersion(remoteServerInfo.DatabaseVersion))
            {
                stringBuilder.AppendLine(DataMessageResource.InvalidDatabaseVersion);
            }

            if (!localServerInfo.IsolationEnabled || !remoteServerInfo.IsolationEnabled)
            {
                stringBuilder.AppendLine(DataMessageResource.InvalidDatabaseSetting);
            }

            if (!localServerInfo.HasAccess || !remoteServerInfo.HasAccess)
            {
                stringBuilder.AppendLine(DataMessageResource.InvalidDbAccess);
            }

            if (localServerInfo.BatchSize != remoteServerInfo.BatchSize)
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidBatchSize, localServerInfo.BatchSize, remoteServerInfo.BatchSize));
            }

            // Index range is checked only when neither end needs a scope and the provider is not
            // IsApp; a ServerIndex equal to MaxIndex is allowed.
            if (!localServerInfo.NeedsScope && !remoteServerInfo.NeedsScope && provider != SyncScopeProvider.IsApp)
            {
                if (localServerInfo.ServerIndex > localServerInfo.MaxIndex || remoteServerInfo.ServerIndex > remoteServerInfo.MaxIndex)
                {
                    stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidIndexRange, localServerInfo.ServerIndex, localServerInfo.MaxIndex, remoteServerInfo.ServerIndex, remoteServerInfo.MaxIndex));
                }
            }

            // Empty Guids are skipped, so two ends that both lack a ScopeId never count as a
            // clash.
            if (provider != SyncScopeProvider.IsApp && localServerInfo.ScopeId != Guid.Empty && remoteServerInfo.ScopeId != Guid.Empty && localServerInfo.ScopeId == remoteServerInfo.ScopeId)
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidScope, localServerInfo.ScopeId));
            }

            // Indexes of zero or below are skipped, so only two equal positive indexes are
            // rejected.
            if (provider != SyncScopeProvider.IsApp && localServerInfo.ServerIndex > 0 && remoteServerInfo.ServerIndex > 0 && localServerInfo.ServerIndex == remoteServerInfo.ServerIndex)
            {
                stringBuilder.AppendLine(string.Format(DataMessageResource.InvalidServerIndex, localServerInfo.ServerIndex, remoteServerInfo.ServerIndex));
            }
            if (stringBuilder.Length > 0)
            {
                // Both connection errors are repeated at the end, then the full text is logged and
                // thrown as DatabaseSyncValidationException.
                stringBuilder.AppendLine(string.Format(DataMessageResource.InnerException, localServerInfo.Error, remoteServerInfo.Error));
                ConsoleWriter.WriteLine("error", stringBuilder.ToString());
                throw new DatabaseSyncValidationException(stringBuilder.ToString());
            }
        }

        /// <summary>
        /// Checks the database version
        /// </summary>
        /// <param name="version"></param>
        /// <returns></returns>
        internal static bool IsValidDbVersion(string version)
        {
            try
            {
                // Expects at least three dot-separated numeric parts. && binds tighter than ||, so
                // the test is major above 9, or major 9 with third part at least 3042. Examples:
                // 10.0.1600 passes, 9.00.3042 passes, 9.00.1399 fails, and 9.0 throws on the
                // missing third part.
                string[] buildVersion = version.Split('.');
                if (Convert.ToInt32(buildVersion[0]) > 9 || Convert.ToInt32(buildVersion[0]) == 9 && Convert.ToInt32(buildVersion[2]) >= 3042)
                {
                    return true;
                }
                return false;
            }
            catch
            {
                return false;
            }
        }

        internal static void ValidateConfiguration(string version)
        {
        }

        /// <summary>
        /// Returned Resutl template
        /// </summary>
        /// <param name="d"></param>
        /// <returns></returns>
        internal static string RaisedResultTemplate(Direction d)
        {
            // Direction.Down selects UpResult and Direction.Up selects DnResult; Bi and any other
            // value select BiResult.
            switch (d)
            {
                case Direction.Down:
                    return DataMessageResource.UpResult;
                case Direction.Up:
                    return DataMessageResource.DnResult;
                default:
                    return DataMessageResource.BiResult;
            }
        }

        /// <summary>
        /// Each script-list property builds a new array on every get, so a caller that changes the
        /// returned array does not affect later calls.
        /// </summary>
        internal static ScriptType[] DestinationNonDefaultScope
        {
            get
            {
                return new ScriptType[]
                { 
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.DeleteModelData
                };
            }
        }

        /// <summary>
        /// Same entries as DestinationNonDefaultScope with DeleteContentFolder placed first.
        /// </summary>
        internal static ScriptType[] DestinationScope
        {
            get
            {
                return new ScriptType[]
                { 
                    ScriptType.DeleteContentFolder,
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.DeleteModelData
                };
            }
        }

        /// <summary>
        /// OriginScope and DescriptionOnly hold the same five entries in the same order, with
        /// CreateAppTrigger placed before DeleteModelData.
        /// </summary>
        internal static ScriptType[] OriginScope
        {
            get
            {
                return new ScriptType[]
                { 
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.CreateAppTrigger,
                    ScriptType.DeleteModelData
                };
            }
        }


        /// <summary>
        /// Starts with the two folder-structure entries, then the four data deletes in the order
        /// DestinationNonDefaultScope uses.
        /// </summary>
        internal static ScriptType[] BackupRestoreScope
        {
            get
            {
                return new ScriptType[]
                {                        
                    ScriptType.CreateFolderStructure,
                    ScriptType.UpdateFolderStructurePaths,
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.DeleteModelData
                };
            }
        }

        internal static ScriptType[] DescriptionOnly
        {
            get
            {
                return new ScriptType[]
                { 
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.CreateAppTrigger,
                    ScriptType.DeleteModelData
                };
            }
        }

        internal static ScriptType[] ScopeOnly
        {
            get
            {
                return new ScriptType[]
                {
                    ScriptType.DeleteMetadataData
                };
            }
        }

        /// <summary>
        /// DestinationScope's entries with UpdateFolderStructurePaths placed in front.
        /// </summary>
        internal static ScriptType[] DestinationScopeForcedInitialSync
        {
            get
            {
                return new ScriptType[]
                { 
                    ScriptType.UpdateFolderStructurePaths,
                    ScriptType.DeleteContentFolder,
                    ScriptType.DeleteCMSContentData,
                    ScriptType.DeleteContentData,
                    ScriptType.DeleteMetadataData,
                    ScriptType.DeleteModelData
                };
            }
        }

        internal static string GetAllScopeFilters(Dictionary<string, List<string>> scopeFilters)
        {
            // A null or empty dictionary gives an empty string. Each entry becomes Key:k, a tab,
            // then Values: with its values joined by comma and space, and nothing separates
            // entries, so {a:[x,y], b:null} gives Key:a\tValues:x, yKey:b\tValues: in dictionary
            // enumeration order.
            StringBuilder stringBuilder = new StringBuilder();
            if (scopeFilters != null && scopeFilters.Count > 0)
            {
                var vals = new StringBuilder();
                foreach (var filter in scopeFilters)
                {
                    // The shared builder is cleared for each entry so values from the previous key
                    // do not carry over; a null list leaves the Values part empty.
                    vals.Clear();
                    if (filter.Value != null)
                    {
                        for (int i = 0; i < filter.Value.Count; i++)
                        {
                            if (i == 0)
                            {
                                vals.Append(filter.Value[i]);
                            }
                            else
                            {
                                vals.Append(", " + filter.Value[i]);
                            }
                        }
                    }
                    stringBuilder.Append(string.Format("Key:{0}\tValues:{1}", filter.Key, vals));
                }
            }
            return stringBuilder.ToString();
        }

        internal static bool NeedsNotification(DataSyncRequest dataSyncRequest)
        {
            // Returns true when SyncScopes contains any of jallavik, content or folder, and false
            // otherwise.
            if (dataSyncRequest.SyncScopes.Contains("jallavik") ||
                dataSyncRequest.SyncScopes.Contains("content") ||
                dataSyncRequest.SyncScopes.Contains("folder"))
            {
                return true;
            }
            return false;
        }
    }
}
