/*
 * Pushes a server's sync position (MaxId and ServerNumber) into a site's server-info XML file and
 * into the settings table of each matching site database, then starts asynchronous updates on
 * related remote servers. UpdateServerInfoList finds the current server's row in the incoming list
 * and writes it to its database. It then loads the XML list from a folder path, fills in missing
 * info and merges rows, saves the file, and writes every row to the database before fanning out.
 * Both methods keep static lists of request ids under locks, so a request id that has already been
 * handled is skipped.
 */
using System;
using System.Collections.Generic;
using System.Data;
using System.Data.Common;
using System.Linq;
using Jallavik.FileSync.Common;
using Jallavik.FileSync.Common.DataConfiguration;
using Microsoft.Practices.EnterpriseLibrary.Data;
using Jallavik.WindowsServices.Common;

namespace Jallavik.Sync.SyncServices
{
    /// <summary>
    /// Pairs a ScheduleInfo with an optional package id; PackageId is a nullable public field, so a
    /// result can carry no package.
    /// </summary>
    public class GetScheduleInfoResult
    {
        public ScheduleInfo scheduleInfo
        {
            get;
            set;
        }

        public Guid? PackageId;
    }

    /// <summary>
    /// All state is static, so every instance shares the same request-id lists, update cache and
    /// site database source.
    /// </summary>
    internal class ServerInfoXmlUpdater
    {
        /// <summary>
        /// Keyed by a string built from database name, MaxId and ServerNumber; the value is the UTC
        /// time of the last successful database write for that key.
        /// </summary>
        private static DataCacheHelper<string, DateTime?> _updateServerInfoCacheHelper =
            new DataCacheHelper<string, DateTime?>(1, null);

        /// <summary>
        /// Static but assigned by the instance constructor, so each new instance replaces the
        /// source that all instances use.
        /// </summary>
        private static ISiteDBCommonData _siteDbCommonData = null;

        internal ServerInfoXmlUpdater(ISiteDBCommonData siteDbCommonData)
        {
            _siteDbCommonData = siteDbCommonData;
        }

        /// <summary>
        /// Request ids already handled by UpdateServerInfoList; ids are only added and never
        /// removed.
        /// </summary>
        private static List<Guid> _servicedUpdateServerInfoListRequestIds = new List<Guid>();
        private static object _servicedUpdateServerInfoListRequestIdsSyncLock = new object();

        /// <summary>
        /// currentServerVirtualInfoList supplies the rows treated as authoritative, and
        /// currentServerVirtualInfoListCopy collects the rows already handled. The two connection
        /// strings identify the sending server and this server.
        /// </summary>
        internal void UpdateServerInfoList(Guid requestId,
            List<SyncServerInfo> currentServerVirtualInfoList, string sendingServerConnInfo,
            string currentServerConnInfo,
            List<SyncServerInfo> currentServerVirtualInfoListCopy)
        {
            // The lock guards only the lookup; the return here happens before the try, so a
            // repeated request is not recorded again.
            lock (_servicedUpdateServerInfoListRequestIdsSyncLock)
            {
                if (_servicedUpdateServerInfoListRequestIds.Contains(requestId))
                {
                    DebugWriter.WriteLine("serverinfo", "Already serviced request earlier."); //EntryNo:57
                    return;
                }
            }
            DebugWriter.MarkMethodEntry("serverinfo"); //EntryNo:62
            try
            {
                // Takes the first row whose connection info matches this server by
                // ConnStringHelper.AreEqual; the whole method depends on finding it.
                SyncServerInfo virtualCurrentServerInfo =
                    currentServerVirtualInfoList.Where(p =>
                        ConnStringHelper.AreEqual(p.ConnectionInfo, currentServerConnInfo)).FirstOrDefault();
                if (virtualCurrentServerInfo == null)
                {
                    DebugWriter.WriteLine("serverinfo",
                        "Returning, as current server info could not be retrieved from currentServerVirtualInfoList. [basic assumption failure]"); //EntryNo:77
                    return;
                }
                // performIdCheck is false so that the id check in UpdateServerInfo cannot block
                // this write. UpdateServerInfo still adds requestId to its own list in its finally
                // block.
                UpdateServerInfo(requestId, virtualCurrentServerInfo, false);

                DebugWriter.WriteLine("serverinfo", "Retrieved virtualCurrentServerInfo from currentServerVirtualInfoList."); //EntryNo:86

                //For the remote server, the remote server's spIndexUpdate for its virtualCurrentServerInfo
                string remoteSiteFileFolderPath = virtualCurrentServerInfo.RemoteSiteAddress;

                // When the sending server also appears in the list, its row takes this server's
                // MaxId, is marked updated and is added to the handled list. The XML path then
                // switches from RemoteSiteAddress to that row's SitePath.
                SyncServerInfo sendingServerUpdatedInfo =
                    currentServerVirtualInfoList.Where(p =>
                        ConnStringHelper.AreEqual(p.ConnectionInfo, sendingServerConnInfo)).FirstOrDefault();
                if (sendingServerUpdatedInfo != null)
                {
                    sendingServerUpdatedInfo.AmIUpdated = true;
                    sendingServerUpdatedInfo.MaxId = virtualCurrentServerInfo.MaxId;
                    currentServerVirtualInfoListCopy.Add(sendingServerUpdatedInfo);
                    //For the source server, the sending server's spIndexUpdate for its virtualCurrentServerInfo
                    remoteSiteFileFolderPath = sendingServerUpdatedInfo.SitePath;

                    DebugWriter.WriteLine("serverinfo", "Retrieved sendingServerUpdatedInfo from currentServerVirtualInfoList. [unusual for 8.5]"); //EntryNo:105
                }

                //Gets XML File available on the local server
                SyncServerInfoList remoteSiteServerInfoList = new SyncServerInfoList();
                // The list is read from whichever folder path was chosen above and is later
                // written back to the same path.
                remoteSiteServerInfoList.Load(remoteSiteFileFolderPath);

                DebugWriter.WriteLine("serverinfo",
                    string.Format("Loaded SyncServerInfoList for remoteSiteFolderPath='{0}'",
                        remoteSiteFileFolderPath)); //EntryNo:112

                //Update missing information conditioned on possibility to update
                if (ServerInfoListUpdateHelper.UpdateMissingInfoIfPossible(virtualCurrentServerInfo,
                        remoteSiteServerInfoList) ==
                    ServerInfoListUpdateHelper.MissingInfoUpdateStatus.InfoMissingAndNotUpdateable)
                {
                    // Only InfoMissingAndNotUpdateable stops processing; any other status lets the
                    // merge continue with whatever was filled in.
                    DebugWriter.WriteLine("serverinfo",
                        "Returning as virtualCurrentServerInfo does not contain critical info and is not updateable. Further processing not possible."); //EntryNo:116
                    return;
                }

                // This check only logs; the merge and update steps below run whether or not the
                // row was already present.
                if (remoteSiteServerInfoList.ContainsInfo(virtualCurrentServerInfo))
                {
                    //No Change on local server to the virtualCurrentServerInfo since remote server already contains it
                    DebugWriter.WriteLine("serverinfo",
                        "remoteSiteServerInfoList already contains the virtualCurrentServerInfo row and associated values."); //EntryNo:122
                }
                //Replace the authoritative information for all analogous rows as deemed authoritative from input
                ServerInfoListUpdateHelper.ReplaceAnalogousRowsInXmlFileWithRemoteRows(currentServerVirtualInfoList,
                    remoteSiteServerInfoList);
                //Get all related rows to the virtualCurrentServerInfo which would need updating anyway
                List<SyncServerInfo> immediateRelatedRows =
                    ServerInfoListUpdateHelper.GetUpdatedRowsRelatedToVirtualCurrentServerInfo(
                        remoteSiteServerInfoList, virtualCurrentServerInfo);
                //Update all distant rows as updatable with the help of rows already known to be updatable 
                List<SyncServerInfo> allRelatedRows =
                    ServerInfoListUpdateHelper.UpdateRowsDistantlyRelatedToVirtualCurrentServerInfo(
                        immediateRelatedRows, remoteSiteServerInfoList, currentServerVirtualInfoListCopy,
                        virtualCurrentServerInfo);

                // Saving before the database loop means the merged file survives even if later
                // database writes fail.
                remoteSiteServerInfoList.Save(remoteSiteFileFolderPath); //Save as this is not the final copy yet

                DebugWriter.WriteLine("serverinfo",
                    string.Format("Saved XML to remoteSiteFolderPath={0}.", remoteSiteFileFolderPath)); //EntryNo:134

                // Each row in the merged list is written to its database. A failure is logged and
                // swallowed, so one bad row does not stop the remaining rows or the fan-out.
                for (int i = 0; i < remoteSiteServerInfoList.Count; i++) //Giving it some importance, DB will get updated first
                {
                    try
                    {
                        UpdateServerInfo(requestId, remoteSiteServerInfoList[i], false);
                    }
                    catch (Exception ex)
                    {
                        ConsoleWriter.WriteLine(ex);
                    }
                }

                //Update all other info in the related remote servers' XML info list
                //So that all are in Sync
                foreach (SyncServerInfo relatedRow in immediateRelatedRows)
                {
                    // A related row gets an asynchronous update (with the final flag true) when
                    // its connection is absent from either the handled list or the incoming list.
                    if (currentServerVirtualInfoListCopy.Exists(p =>
                            ConnStringHelper.AreEqual(p.ConnectionInfo, relatedRow.ConnectionInfo)) == false ||
                        currentServerVirtualInfoList.Exists(p =>
                            ConnStringHelper.AreEqual(p.ConnectionInfo, relatedRow.ConnectionInfo)) == false)
                    {
                        ServerInfoListUpdateHelper.UpdateRemoteServerInfoListAsync(requestId, relatedRow,
                            sendingServerConnInfo, currentServerConnInfo, true);
                    }
                }

                // Collects distinct server names other than the current row's remote server and
                // this host, limited to rows that share a database relationship with
                // allRelatedRows.
                var otherRemoteServerNames =
                    remoteSiteServerInfoList.Where(
                            p =>
                                !ConfigStringComparer.AreEqual(p.RemoteServerName,
                                    virtualCurrentServerInfo.RemoteServerName) &&
                                !ConfigStringComparer.AreEqual(p.RemoteServerName, ServiceConfiguration.GetHostName()) &&
                                SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedRows, p))
                        .Select(p => p.RemoteServerName)
                        .Distinct()
                        .ToList();

                // Keeps every row of those servers that shares a relationship, so one server name
                // can still appear several times here.
                var otherRemoteServerInfo =
                    remoteSiteServerInfoList.Where(p => otherRemoteServerNames.Contains(p.RemoteServerName) &&
                                                        SyncServerInfo.ContainsSameDBRelationshipItem(allRelatedRows, p)
                                                        == true).ToList();

                // Keeps only the first row per server name, so each remote server gets one update
                // call; rows A1, A2, B1 become A1, B1.
                var selectedRemoteServerNames = new List<SyncServerInfo>();
                foreach (var info in otherRemoteServerInfo)
                {
                    if (selectedRemoteServerNames.Count == 0)
                    {
                        selectedRemoteServerNames.Add(info);
                        continue;
                    }
                    else if (selectedRemoteServerNames.Where(p => ConfigStringComparer.AreEqual(p.RemoteServerName, info.RemoteServerName)).FirstOrDefault() == null)
                    {
                        selectedRemoteServerNames.Add(info);
                    }
                }

                //Update all others
                foreach (SyncServerInfo info in selectedRemoteServerNames)
                {
                    // Unlike the related-row updates above, these calls pass false as the final
                    // flag.
                    ServerInfoListUpdateHelper.UpdateRemoteServerInfoListAsync(requestId, info, sendingServerConnInfo,
                        currentServerConnInfo, false);
                }
            }
            catch
            {
                //Counter for exception generated
                JallavikWinServicePerfCounters.Default.IncrementExceptionsGenerated();
                // The bare throw rethrows the exception with its original stack after the counter
                // has been incremented.
                throw;
            }
            finally
            {
                // Runs on success, on failure and on the early returns inside the try, so the
                // request is marked handled in every one of those cases.
                lock (_servicedUpdateServerInfoListRequestIdsSyncLock)
                {
                    _servicedUpdateServerInfoListRequestIds.Add(requestId);
                }
            }
        }


        /// <summary>
        /// A separate id list used only by UpdateServerInfo, so the two methods track handled
        /// requests independently.
        /// </summary>
        private static List<Guid> _servicedUpdateServerInfoRequestIds = new List<Guid>();
        private static object _servicedUpdateServerInfoRequestIdsSyncLock = new object();

        /// <summary>
        /// Writes serverInfo's MaxId and ServerNumber to the settings table of the site database
        /// matched by its connection info and site path. With performIdCheck true, a request id
        /// seen before is skipped.
        /// </summary>
        internal void UpdateServerInfo(Guid requestId, SyncServerInfo serverInfo, bool performIdCheck = true)
        {
            lock (_servicedUpdateServerInfoRequestIdsSyncLock)
            {
                //Block for DB only
                if (performIdCheck && _servicedUpdateServerInfoRequestIds.Contains(requestId))
                {
                    // The request is skipped only when performIdCheck is true;
                    // UpdateServerInfoList passes false to bypass this check.
                    DebugWriter.WriteLine("serverinfo", "Already serviced request earlier."); //EntryNo:218
                    return;
                }
            }

            DebugWriter.WriteLine("serverinfo",
                string.Format("Updating database with share_index= {0}, server_index={1}, ConnectionString={2}",
                    serverInfo.MaxId, serverInfo.ServerNumber, ConnStringParser.GetSecureString(serverInfo.ConnectionInfo)
                    )); //EntryNo:223

            //Update database (share_index)
            try
            {
                SiteDbConfigurationList siteDbSettingsAvailable = _siteDbCommonData.SiteDbConfigList;
                // Matches by both connection info and SitePath; a null result falls through to the
                // logging branch below.
                var currentSiteSettingsForServerInfoConnection =
                    _siteDbCommonData.SiteDbConfigList.GetSiteDBSettingsForConnection(siteDbSettingsAvailable,
                        serverInfo.ConnectionInfo, serverInfo.SitePath);

                //Set DB value, if previous DB value is empty or null OR incoming MaxId is less than what's there (in DB) already
                if (currentSiteSettingsForServerInfoConnection != null)
                {
                    // For database SiteA, MaxId 500 and ServerNumber 3 the key is
                    // "database=SiteA&maxid=500&servernumber3", so any change in the three values
                    // gives a fresh key.
                    string cacheKey = String.Format("database={0}&maxid={1}&servernumber{2}", currentSiteSettingsForServerInfoConnection.Database, serverInfo.MaxId, serverInfo.ServerNumber);
                    DateTime? cacheValue = null;
                    // Returns early only when the key is found and holds a timestamp; a found key
                    // with a null value still runs the update.
                    if (_updateServerInfoCacheHelper.GetCachedItem(cacheKey, ref cacheValue))
                    {
                        if (cacheValue.HasValue)
                        {
                            DebugWriter.WriteLine("serverinfo",
                                "Skipping DB Execution as DB updated with same values less than 5 minutes ago."
                                ); //EntryNo:241
                            return;
                        }
                    }

                    // The Enterprise Library factory resolves the database by the configured name
                    // taken from the site settings.
                    Database db = new DatabaseProviderFactory().Create(currentSiteSettingsForServerInfoConnection.Database);
                    DbCommand dbCommand = null;

                    DebugWriter.WriteLine("serverinfo",
                        string.Format("The database name is: {0}",
                            currentSiteSettingsForServerInfoConnection.Database)); //EntryNo:249

                    //Is server index part first time set
                    if (serverInfo.ServerNumber < 1)
                    {
                        // A ServerNumber below 1 means no server index has been assigned yet, so
                        // only share_index is touched.
                        DebugWriter.WriteLine("serverinfo",
                            "Going to update share_index (MAX ID) only; as server_index passed is less than 1."); //EntryNo:253
                        DebugWriter.WriteLine("serverinfo",
                            "share_index (MAX ID) will only be updated if it is less (in the DB) than the value being passed."
                            ); //EntryNo:254

                        // share_index only ever rises: with 400 stored and MaxId 500 it becomes
                        // 500, while with 600 stored it stays 600.
                        dbCommand =
                            db.GetSqlStringCommand(
                                "update settings set share_index = @maxId where (share_index IS NULL) OR (share_index < @maxId)");
                        db.AddInParameter(dbCommand, "@maxId", DbType.Int64, serverInfo.MaxId);
                        db.ExecuteNonQuery(dbCommand);
                    }
                    else
                    {
                        DebugWriter.WriteLine("serverinfo", "Going to update share_index (MAX ID) only (first)."
                            ); //EntryNo:261
                        DebugWriter.WriteLine("serverinfo",
                            "share_index (MAX ID) will only be updated if it is less (in the DB) than the value being passed."
                            ); //EntryNo:262

                        // The same rising-only update as the branch above, run first before
                        // server_index is considered.
                        dbCommand =
                            db.GetSqlStringCommand(
                                "update settings set share_index = @maxId where (share_index IS NULL) OR (share_index < @maxId)");
                        db.AddInParameter(dbCommand, "@maxId", DbType.Int64, serverInfo.MaxId);
                        db.ExecuteNonQuery(dbCommand);

                        DebugWriter.WriteLine("serverinfo",
                            "Going to update server_index only if it is less than 1 in the database."
                            ); //EntryNo:268

                        // server_index is written only while it is unset or below 1, so once a
                        // valid index is stored it is never overwritten.
                        dbCommand =
                            db.GetSqlStringCommand(
                                "update settings set server_index = @serverNumber where (server_index IS NULL) OR (server_index < 1)");
                        db.AddInParameter(dbCommand, "@serverNumber", DbType.Int64, serverInfo.ServerNumber);
                        db.ExecuteNonQuery(dbCommand);
                    }

                    // The cache is updated only after every statement succeeds; an exception skips
                    // this line, so the next call retries.
                    _updateServerInfoCacheHelper.AddToCache(cacheKey, DateTime.UtcNow);

                    DebugWriter.WriteLine("serverinfo", "Completed Non-Query Execution."); //EntryNo:275
                }
                else
                {
                    // No matching settings is logged as an exception object but not thrown.
                    // Nothing is cached in this case, and the request id is still recorded.
                    Console.WriteLine(
                        new Exception(String.Format(
                            "{0}: No database found in SiteDBSettings for connection string: '{1}'. The serverInfo supplied was: '{2}'",
                            ServiceConfiguration.GetHostName(),
                            ConnStringParser.GetSecureString(serverInfo.ConnectionInfo),
                            StateExtractor.GetPropertyValues(serverInfo))));
                }
            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex);
                // The exception is logged here and then rethrown to the caller, which inside
                // UpdateServerInfoList's row loop catches and logs it again.
                throw;
            }
            finally
            {
                lock (_servicedUpdateServerInfoRequestIdsSyncLock)
                {
                    // Added even after a failure or the no-settings path, so a later call with the
                    // same id and performIdCheck true is skipped.
                    _servicedUpdateServerInfoRequestIds.Add(requestId);
                }
            }
        }
    }
}
