using System;
using System.IO;
using System.Data;

using Jallavik.DbSync.Core;
using Jallavik.DbSync.Core.Provider;
using Jallavik.DbSync.Core.Diagnostics;
using Jallavik.FileSync.Common;
namespace Jallavik.DbSync.Framework
{
    /// <summary>
    /// Database synchronization Application programming interface (API).
    /// </summary>
    public class DataSyncManager : IDisposable
    {
        #region Fields

        /// <summary>
        /// Progress state for the current Synchronize call. It is replaced at the start of every
        /// call and cleared on Dispose.
        /// </summary>
        private DataSyncProgressEventArgs _eventArgs;

        /// <summary>
        /// Opened at the start of Synchronize and closed in its finally block. Stays null if the
        /// file could not be created, and WriteLine and WriteLineFormat then write nothing.
        /// </summary>
        private StreamWriter _logFileStreamWriter;

        private bool disposed = false;

        private string _releaseVersion = string.Empty;

        #endregion

        #region Constructor(s)
        /// <summary>
        /// Initializes a new instance of the DataSyncManager class.
        /// </summary>
        public DataSyncManager()
        {
            this._releaseVersion = Runtime.ReleaseVersion();
            ScopeInitializing = false;
        }
        #endregion

        #region Public Methods

        /// <summary>
        /// Synchronize data between remote and local takes a DataSyncRequest that contains all the required parameters to process sync.
        /// </summary>
        /// <param name="dataSyncRequest">DataSyncRequest that contains all the required parameters to process sync</param>
        /// <returns>DataSyncStatisticsList containing results of synchronization</returns>
        public DataSyncStatisticsList Synchronize(DataSyncRequest dataSyncRequest)
        {
            DebugWriter.MarkMethodEntry(LoggingCategory.DbSync);
            DataSyncStatisticsList dataSyncStatisticsList = new DataSyncStatisticsList();

            try
            {
                // open the streamwriter for logging progress in a text file
                this.CreateLogFileStreamWriter(dataSyncRequest);
                
                // initialize the eventargs for propagating the progress
                _eventArgs = new DataSyncProgressEventArgs(dataSyncRequest);
                _eventArgs.TotalWork = 0;
                _eventArgs.CompletedWork = 0;
                _eventArgs.Log = String.Empty;

                // A Version on the request overrides the running release version; a null or empty
                // Version falls back to it.
                this._releaseVersion = String.IsNullOrEmpty(dataSyncRequest.Version) ? Runtime.ReleaseVersion() : dataSyncRequest.Version;
          
                // if preview then call getchanges and return the results.
                if (dataSyncRequest.SyncScopeProvider == Core.Enum.SyncScopeProvider.Preview)
                {
                    // A preview yields one statistics entry for the whole request, not one per
                    // scope.
                    dataSyncStatisticsList.Add(this.ProcessPreview(dataSyncRequest));
                    DebugWriter.WriteLine(LoggingCategory.DbSync, "Completed ProcessPreview()");
                }
                else
                {
                    // A new processor is created for each scope, and results are added in scope
                    // order, so entry 0 belongs to the first scope. With no scopes the list stays
                    // empty, and the notification below, which reads entry 0, throws.
                    foreach (string scope in dataSyncRequest.SyncScopes)
                    {
                        DBSyncProcessor provider = new DBSyncProcessor(this);
                        dataSyncStatisticsList.Add(provider.ProcessSync(dataSyncRequest, scope, Core.Enum.ConnectionMode.RemotePart));
                    }
                    DebugWriter.WriteLine(LoggingCategory.DbSync, "Completed ProcessSync()");
                }

                // send notification to both webpages
                if (Utility.NeedsNotification(dataSyncRequest))
                {
                    // This is checked after every scope has run. While a scope is initializing,
                    // the alert is sent only for the UsersOnly and CustomOnly providers.
                    if (!this.ScopeInitializing || dataSyncRequest.SyncScopeProvider == Core.Enum.SyncScopeProvider.UsersOnly || dataSyncRequest.SyncScopeProvider == Core.Enum.SyncScopeProvider.CustomOnly)
                    {
                        // Both URIs are required. If either is missing, nothing is sent; the URIs
                        // are only logged, with "Null or Empty" in place of a missing one.
                        if (!string.IsNullOrEmpty(dataSyncRequest.LocalWebUri) && !string.IsNullOrEmpty(dataSyncRequest.RemoteWebUri))
                        {
                            this.WriteLineFormat(DataMessageResource.WebAlertUrl, dataSyncRequest.LocalWebUri, dataSyncRequest.RemoteWebUri);
                            try
                            {
                            
                                // use the first data sync statistics to lookup if there are effective changes
                                NotifySubscription.Notify(dataSyncRequest.LocalWebUri, dataSyncRequest.RemoteWebUri, dataSyncRequest.SyncScopeProvider
                                    , dataSyncRequest.Direction
                                    , dataSyncStatisticsList[0].LocalMinActiveRowVersion
                                    , dataSyncStatisticsList[0].RemoteMinActiveRowVersion
                                    );
                                DebugWriter.WriteLine(LoggingCategory.DbSync, "Completed NotifySubscription.Notify()");
                            }
                            catch (Exception ex)
                            {
                                ConsoleWriter.WriteLine(ex, args: new object[] { dataSyncRequest });
                                this.WriteLine("Webalert failed:" + ex.ToString());
                                // Thrown after the data has already been synchronized. The outer
                                // catch logs it a second time and rethrows it.
                                throw new Exception("Sync completed but the Webalert notification failed.  Please check the error message for details." + "\n" +
                                    "Error:" + ex.ToString());
                            }
                        }
                        else
                        {
                            this.WriteLineFormat(DataMessageResource.WebAlertUrl, String.IsNullOrEmpty(dataSyncRequest.LocalWebUri) ? "Null or Empty" : dataSyncRequest.LocalWebUri, String.IsNullOrEmpty(dataSyncRequest.RemoteWebUri) ? "Null or Empty" : dataSyncRequest.RemoteWebUri);
                        }
                    }
                }

            }
            catch (Exception ex)
            {
                ConsoleWriter.WriteLine(ex, args: new object[] { dataSyncRequest });
                WriteLine(ex.ToString());
                // A bare throw keeps the original stack trace for the caller.
                throw;
            }
            finally
            {
                // close the streamwriter for logging progress in a text file
                if (_logFileStreamWriter != null)
                {
                    // Runs on both success and failure. The field is not reset to null here.
                    _logFileStreamWriter.Close();
                    _logFileStreamWriter.Dispose();
                }
            }
            
            return dataSyncStatisticsList;
        }

        /// <summary>
        /// Runs the Data Consistency Checker for the specified request.
        /// </summary>
        /// <param name="request">Details regarding the run.</param>
        /// <returns>totalUsers updated;</returns>
        public long RunDcc(DataSyncRequest request)
        {
            RunDCCRequestHandler runDccRequestHandler = new RunDCCRequestHandler(this);
            return runDccRequestHandler.RunDcc(request);
        }
        #endregion


        /// <summary>
        /// Process preview.
        /// </summary>
        /// <param name="dataSyncRequest">The request.</param>
        /// <returns>DataSyncStatistics</returns>
        private DataSyncStatistics ProcessPreview(DataSyncRequest  dataSyncRequest)
        {
            DataSet differenceSet = null;
            DataSet differenceSet2 = null;
            // DoNotSync previews both directions, the same as BiDirectional.
            if (dataSyncRequest.Direction == Core.Enum.Direction.Upload ||
                dataSyncRequest.Direction == Core.Enum.Direction.BiDirectional 
                || dataSyncRequest.Direction == Core.Enum.Direction.DoNotSync)
            {
                // Each direction is tried on its own. A failure is only logged and leaves that
                // DataSet null, so the preview still returns the other direction's result.
                try
                {
                    DBSyncPreviewRequestHandler dBSyncPreviewRequestHandler = new DBSyncPreviewRequestHandler();
                    dBSyncPreviewRequestHandler.GetPreviewChanges(dataSyncRequest, Core.Enum.Direction.Upload, out differenceSet);
                }
                catch(Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, args: new object[] { dataSyncRequest });
                }
            }

            if (dataSyncRequest.Direction == Core.Enum.Direction.Download 
                || dataSyncRequest.Direction == Core.Enum.Direction.BiDirectional 
                || dataSyncRequest.Direction == Core.Enum.Direction.DoNotSync)
            {
                try
                {
                    DBSyncPreviewRequestHandler dBSyncPreviewRequestHandler = new DBSyncPreviewRequestHandler();
                    dBSyncPreviewRequestHandler.GetPreviewChanges(dataSyncRequest, Core.Enum.Direction.Download, out differenceSet2);
                }
                catch(Exception ex)
                {
                    ConsoleWriter.WriteLine(ex, args: new object[] { dataSyncRequest });
                }
            }

            // All counters are zero for a preview. Only the two difference sets carry data: upload
            // first, then download.
            DataSyncStatistics dataSyncStatistics = new DataSyncStatistics(SyncScopeHandler.GetScopeNameForProvider(dataSyncRequest.SyncScopeProvider,dataSyncRequest.LocalSiteVersion), 0, 0, differenceSet, differenceSet2, 0, 0, 0, 0, 0, 0);
            return dataSyncStatistics;
        }

       
        #region Events

        /// <summary>
        /// Event for reporting data sync process
        /// </summary>        
        public delegate void SyncProgressEvent(object sender, DataSyncProgressEventArgs e);

        /// <summary>
        /// Event to track sync progress
        /// </summary>
        public event SyncProgressEvent DataSyncProgress;
        #endregion


        #region internal methods

        /// <summary>
        /// Raises the event SessionProgress of type DataSyncProgressEventArgs
        /// </summary>
        /// <param name="e">DataSyncProgressEventArgs</param>
        /// <remarks>sender is not exposed since we will pass only self</remarks>
        internal virtual void RaiseSessionProgress(DataSyncProgressEventArgs e)
        {
            // Context details are logged even when there are no subscribers.
            e.LogDbSyncContextDetails();
            if (DataSyncProgress != null)
            {
                // A subscriber's exception is logged and swallowed so it cannot abort the sync.
                // Handlers after it in the invocation list are not called for that event.
                try
                {
                    DataSyncProgress(this, e);
                }
                catch (Exception ex)
                {
                    ConsoleWriter.WriteLine(ex);
                }
            }
        }

        /// <summary>
        /// Creates the log file stream writer.
        /// </summary>
        /// <param name="dataSyncRequest">The data sync request.</param>
        internal void CreateLogFileStreamWriter(DataSyncRequest dataSyncRequest)
        {
            try
            {
                // The name is LogPath, then UserId.ProfileId.MM.dd.yyyy, then the UTC time with
                // ':' and ' ' turned into '.', then dbsync and a 32-digit GUID. LogPath is joined
                // without a separator, so it must end with one. ToLongTimeString depends on the
                // current culture.
                _logFileStreamWriter = File.CreateText(
                        String.Format("{0}{1}.{2}.{3}.{4}.dbsync.{5}.log",
                        Runtime.LogPath, dataSyncRequest.UserId, dataSyncRequest.ProfileId, System.DateTime.UtcNow.ToString("MM.dd.yyyy"), System.DateTime.UtcNow.ToLongTimeString().Replace(":", ".").Replace(" ", "."), Guid.NewGuid().ToString().Replace("-", "")));

                //Allowing when error occurs during an upload, then it writes it all to the file
                _logFileStreamWriter.AutoFlush = true;

                WriteLine("Database Sync Run Details");
                WriteLine("----------------------------------------------------------");
                WriteLineFormat("Start Date: {0} at {1}", System.DateTime.UtcNow.ToLongDateString(), System.DateTime.UtcNow.ToLongTimeString());
                WriteLineFormat("LocalConnectionString: {0}", ConnStringParser.GetSecureString(dataSyncRequest.LocalConnectionString));
                WriteLineFormat("LocalSiteVersion: {0}", dataSyncRequest.LocalSiteVersion);
                WriteLineFormat("RemoteConnectionString: {0}", ConnStringParser.GetSecureString(dataSyncRequest.RemoteConnectionString));
                WriteLineFormat("UserId: {0}", dataSyncRequest.UserId);
                WriteLineFormat("IsInitialSync: {0}", dataSyncRequest.IsInitialSync);
                WriteLineFormat("ForceInitialSync: {0}", dataSyncRequest.ForceInitialSync);
                WriteLineFormat("ProfileId: {0}", dataSyncRequest.ProfileId);
                // This passes an empty args array, not null, so it writes a blank line.
                WriteLineFormat("");
                DebugWriter.WriteLine(LoggingCategory.DbSync, "Created log stream");
            }
            catch (Exception ex)
            {
                // Only reported to the console. The sync goes on without a log file when creation
                // failed.
                ConsoleWriter.WriteLine(ex);
            }
        }

        /// <summary>
        /// Writes the line.
        /// </summary>
        /// <param name="msg">The MSG.</param>
        internal void WriteLine(string msg)
        {
            // Debug output is skipped as well when no log file is open.
            if (_logFileStreamWriter != null)
            {
                _logFileStreamWriter.WriteLine(msg);
                DebugWriter.WriteLine(LoggingCategory.DbSync, msg);
            }
        }

        /// <summary>
        /// Writes the line format.
        /// </summary>
        /// <param name="format">The format.</param>
        /// <param name="args">The args.</param>
        internal void WriteLineFormat(string format, params object[] args)
        {
            // A null args array writes nothing, not even the bare format string.
            if ((_logFileStreamWriter != null) && (args != null))
            {
                _logFileStreamWriter.WriteLine(String.Format(format, args));
                DebugWriter.WriteLine(LoggingCategory.DbSync, String.Format(format, args));
            }
        }

        ~DataSyncManager()
        {
            // Passes false so that managed fields are not touched from the finalizer.
            this.Dispose(false);
        }

        public virtual void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion
        #region Virtual Methods

        /// <summary>
        /// Only the progress args are released. The log writer is closed by Synchronize, not here.
        /// Calls after the first do nothing.
        /// </summary>
        public virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                if (disposing)
                {
                    _eventArgs = null;
                }
                disposed = true;
            }
        }

        #endregion
        #region public properties

        /// <summary>
        /// Used to pass parameter between client and server for update scope.
        /// </summary>
        public bool ScopeInitializing { get; set; }
        /// <summary>
        /// Overwritten by every Synchronize call, so a value set before the call does not last.
        /// </summary>
        public string ReleaseVersion { get { return _releaseVersion; } set { _releaseVersion = value; } }

        public DataSyncProgressEventArgs DataSyncEventArgs { get { return _eventArgs; } set { _eventArgs = value; } }

        #region BulkImport
        /// <summary>
        /// Bulk inserts the specified data sync request.
        /// </summary>
        /// <param name="dataSyncRequest">The data sync request.</param>
        /// <param name="currentScope">The current scope.</param>
        /// <param name="connectionMode">The connection mode.</param>
        internal DataSyncStatistics BulkImport(DataSyncRequest dataSyncRequest, string currentScope = "jallavik", Core.Enum.ConnectionMode connectionMode = Core.Enum.ConnectionMode.RemotePart)
        {
            // By default the scope is "jallavik" and the mode is RemotePart, the same mode
            // Synchronize uses for each scope.
            BulkImportRequestHandler importRequestHandler = new BulkImportRequestHandler(this);
            return importRequestHandler.BulkImport(dataSyncRequest, currentScope, connectionMode);
        }
        #endregion BulkImport
        #endregion
    }
}
