/*
 * Runs one sync pass between a local directory and an S3 bucket. On template syncs it also uploads
 * to the bucket a list of the files the pass changed. Synchronize builds local and remote request
 * paths and resolves the replica id and knowledge file names. It then creates an S3SyncProvider
 * for the bucket and a FileSyncProvider for the directory, and hands both to a SyncOrchestrator.
 * While the orchestrator runs, the S3 provider raises ApplyingChange for each change it applies;
 * the handler collects these into _applyingChanges, which GetApplyingChanges exposes afterwards.
 */
using System ;
using System.Collections.Generic ;
using System.IO ;
using System.Net ;
using System.Text ;
using Amazon.S3 ;
using Jallavik.Cloud.Amazon ;
using Jallavik.Cloud.Amazon.Storage ;
using Jallavik.Cloud.Azure.Sync ;
using Jallavik.Cloud.Common ;
using Jallavik.Cloud.Sync ;
using Jallavik.FileSync.Common ;
using Microsoft.Synchronization ;
using Microsoft.Synchronization.Files ;

namespace Jallavik.Cloud.Amazon.BlobSync
{
    /// <summary>
    /// Synchronizes a local directory with an Amazon S3 bucket.
    /// </summary>
    public sealed class S3SyncManager : BlobSyncEventHandler, IBlobSyncService, IDisposable
    {
        /// <summary>
        /// Changes the S3 provider reported during the latest Synchronize call. The list is cleared
        /// at the start of each call and filled only through addApplyingChanges.
        /// </summary>
        private List<Jallavik.Cloud.Sync.SessionChangeData> _applyingChanges;

        private AmazonS3Client _awsClient;

        /// <summary>
        /// accountName and accountKey are used as the AWS access key and secret key. Both the token
        /// object and the client are built from them. Any exception raised here is rethrown as a
        /// plain Exception with a fixed message and no inner exception.
        /// </summary>
        public S3SyncManager(String accountName, String accountKey, Boolean useHttps = false)
        {
            _applyingChanges = new List<Jallavik.Cloud.Sync.SessionChangeData>();

            try
            {
                _APITokens = new AWSAPITokens();
                _APITokens.AccessKey = accountName;
                _APITokens.SecretKey = accountKey;

                _awsClient = new AmazonS3Client(accountName, accountKey);
            }
            catch
            {
                throw new Exception("Unable to attach the container");
            }
        }

        /// <summary>
        /// Holds pathToSync only while the orchestrator runs; the finally block in Synchronize
        /// resets it to empty.
        /// </summary>
        private string _eventingPath = String.Empty;
        /// <summary>
        /// Returns the live list, not a copy, so its contents change when the next Synchronize call
        /// clears and refills it.
        /// </summary>
        public List<Jallavik.Cloud.Sync.SessionChangeData> GetApplyingChanges()
        {
            return this._applyingChanges;
        }



        private CommonBucketManager _commonBucketManager;
        /// <summary>
        /// Created on first use from _APITokens, which the constructor has already set, and reused
        /// afterwards.
        /// </summary>
        private CommonBucketManager commonBucketManager
        {
            get {
                if( _commonBucketManager == null )
                {
                    _commonBucketManager = new CommonBucketManager(_APITokens);
                }
                return _commonBucketManager;
            }
        }

        private string _knowledgeFileName;
        private string _knowledgeFileFullName;
        private string _syncReplicaIdFileFullName;
        private string _jallavikReplicaIdFileFullName;

        private AWSAPITokens _APITokens;
        private Guid _replicaId = Guid.Empty;

        /// <summary>
        /// An AmazonS3Exception is passed to S3Exception.Throw, which always throws, so callers see
        /// a plain Exception; other exception types pass through unchanged.
        /// </summary>
        public void DeleteBucket(string bucketName)
        {
            try
            {
                S3Helper.DeleteBucket(_awsClient, bucketName);
            }
            catch (AmazonS3Exception ex)
            {
                S3Exception.Throw(ex);
            }
        }

        public void Synchronize(BasicSyncProfile profileActions, string pathToSync, string containerName, string resourceFolderType, BlobSyncDirection direction)
        {
            bool isTemplateSync = false;
            string rootPath = resourceFolderType;
            string bucketName = containerName;
            string computeName = "";
            string deploymentName = "";

            // For the template folder type, the caller's containerName and resourceFolderType are
            // replaced by a bucket name and root path that CommonBucketManager generates.
            if (resourceFolderType == "ektronwad-sync-template")
            {
                isTemplateSync = true;
                CloudServiceRequest serviceRequest = ProfileHelper.deserializeDeploymentArgumentsFromString(profileActions.ExternalArgs);
                // The compute name comes from the profile's ExternalArgs. If any link in that
                // chain is null or the name is empty, both names stay empty before the bucket path
                // is built.
                if (serviceRequest != null && serviceRequest.ServiceArguments != null && serviceRequest.ServiceArguments.ComputeArguments != null
                    && !string.IsNullOrEmpty(serviceRequest.ServiceArguments.ComputeArguments.Name))
                {
                    computeName = serviceRequest.ServiceArguments.ComputeArguments.Name;
                    deploymentName = serviceRequest.ServiceArguments.ComputeArguments.Name;
                }
                rootPath = commonBucketManager.GetCommonBucketPath(false, computeName, deploymentName, "ektronwad-sync-template", "");
                bucketName = commonBucketManager.GenerateBucketName();
            }

            // The two requests differ only in the third argument: the host name on the local side,
            // rootPath on the remote side. ValidateDirectoryPath is then called on each.
            BlobSyncRequest localRequest = new BlobSyncRequest(pathToSync, bucketName, Dns.GetHostName(), "s3.amazonaws.com");
            BlobSyncRequest remoteRequest = new BlobSyncRequest(pathToSync, bucketName, rootPath, "s3.amazonaws.com");
            SyncHelper.ValidateDirectoryPath(localRequest);
            SyncHelper.ValidateDirectoryPath(remoteRequest);

            // A pass counts as a first sync only when the remote metadata path has no blobsync.id
            // file and the direction is both ways; one-way syncs are never first syncs. The flag
            // is handed to S3BlobStore.
            bool isFirstSync = !File.Exists(remoteRequest.MetadataPath + "\\blobsync.id") && direction == BlobSyncDirection.UploadAndDownload;

            // Cleared here so the list and any uploaded change list cover only this pass.
            if (_applyingChanges != null)
                _applyingChanges.Clear();

            S3BlobStore blobStore = new S3BlobStore(bucketName, rootPath, pathToSync, _APITokens.AccessKey, _APITokens.SecretKey, isFirstSync);
            S3SyncProvider s3Provider = null;
            List<string> assetFolders = new List<string> { "assets", "privateassets", "uploadedfiles", "uploadedimages" };
            FileSyncProvider fileProvider = null;
            List<string> excludedFolders = null;
            List<string> excludedFiles = null;
            FileSyncScopeFilter filter = null;

            // The exclusion filter is built only for template syncs. Otherwise filter stays null
            // and the FileSyncProvider receives no filter.
            if (isTemplateSync)
            {
                excludedFolders = new List<string>();
                // The two folder lists differ only in the trailing bin entry, so bin is excluded
                // only when SyncBin is false.
                if (!profileActions.SyncBin)
                {
                    excludedFolders.AddRange("azuredeploy,.svn,workarea,latestchanges,obj,TellaraSyncStatus,app_data,app_globalresources,app_webreferences,logs,assetmanagement,aspnet_client,app_browsers,bin".Split(','));
                }
                else
                {
                    excludedFolders.AddRange("azuredeploy,.svn,workarea,latestchanges,obj,TellaraSyncStatus,app_data,app_globalresources,app_webreferences,logs,assetmanagement,aspnet_client,app_browsers".Split(','));
                }
                // Asset folders are excluded from every template sync, whatever SyncBin is.
                excludedFolders.AddRange(assetFolders);

                excludedFiles = new List<string>();
                excludedFiles.AddRange("robots.txt,explorerappsettings.aspx,explorerappsettings.aspx.cs".Split(','));
                // Besides the three named files, the entries of
                // GlobalVariable.TemplateExtensionExcludeList and GlobalVariable.CurrentCMSDllList
                // are also excluded.
                excludedFiles.AddRange(GlobalVariable.TemplateExtensionExcludeList);
                excludedFiles.AddRange(GlobalVariable.CurrentCMSDllList);

                // An attribute mask of 0 excludes no files by attribute, and a null include list
                // leaves every file name eligible unless it is excluded above.
                filter = new FileSyncScopeFilter(excludedFiles, excludedFolders, 0, null);
            }

            string syncKnowledgeFileFullName;
            try
            {
                KnowledgeFileHelper.GetIdFileName(pathToSync, rootPath, profileActions);
                // The local id file sits in the local metadata path. The remote one uses the same
                // helper-built name with an mssync_ prefix, under the remote metadata path.
                _jallavikReplicaIdFileFullName = localRequest.MetadataPath + "\\" + KnowledgeFileHelper.GetIdFileName(pathToSync, rootPath, profileActions);
                _syncReplicaIdFileFullName = remoteRequest.MetadataPath + "\\mssync_" + KnowledgeFileHelper.GetIdFileName(pathToSync, rootPath, profileActions);

                // The replica id read from the local id file also names the knowledge file. The
                // local file provider and the S3 provider therefore use the same file name, each
                // in its own metadata directory.
                _replicaId = SyncHelper.GetReplicaId(_jallavikReplicaIdFileFullName);
                DebugWriter.WriteLine("filesync", string.Format("The jallavik replica id is: {0}", _replicaId));

                _knowledgeFileName = KnowledgeFileHelper.GetKnowledgeFileName(_replicaId);
                DebugWriter.WriteLine("filesync", string.Format("The knowledge file name is: {0}", _knowledgeFileName));

                _knowledgeFileFullName = localRequest.MetadataPath + "\\" + _knowledgeFileName;
                syncKnowledgeFileFullName = remoteRequest.MetadataPath + "\\" + _knowledgeFileName;

                s3Provider = new S3SyncProvider(rootPath, remoteRequest.MetadataPath, blobStore, _syncReplicaIdFileFullName, syncKnowledgeFileFullName);
                // Subscribed before synchronization starts so every insert, update, rename and
                // delete the S3 provider applies lands in _applyingChanges.
                s3Provider.ApplyingChange += azureProvider_ApplyingChange;

                fileProvider = new FileSyncProvider(_replicaId, pathToSync, filter, FileSyncOptions.CompareFileStreams,
                    localRequest.MetadataPath, _knowledgeFileName, localRequest.TempDirectoryPath, localRequest.ConflictLosserPath);
                // Scans the directory and updates the file provider's metadata before the
                // orchestrator starts the session.
                fileProvider.DetectChanges();
            }
            catch (ArgumentException)
            {
                throw;
            }

            try
            {
                _eventingPath = pathToSync;
                SyncOrchestrator orchestrator = new SyncOrchestrator
                {
                    LocalProvider = fileProvider,
                    RemoteProvider = s3Provider,
                    Direction = SyncHelper.GetDirectionOrder(direction)
                };
                // The orchestrator's direction comes from SyncHelper.GetDirectionOrder, which maps
                // the caller's BlobSyncDirection.
                orchestrator.Synchronize();
            }
            finally
            {
                _eventingPath = "";
                // The file provider is disposed even when Synchronize throws.
                fileProvider.Dispose();
            }

            // The change list is uploaded only for template syncs in which at least one change was
            // applied.
            if (_applyingChanges.Count > 0)
            {
                Encoding encoding = Encoding.UTF8;
                if (isTemplateSync)
                {
                    // A fresh GUID in the key makes each pass write a separate metadata object
                    // instead of overwriting an earlier one.
                    string metadataKey = commonBucketManager.GetCommonBucketPath(false, computeName, deploymentName, "ektronwad-sync-metadata", Guid.NewGuid().ToString());
                    string changeList = Serializer.Serialize<List<Jallavik.Cloud.Sync.SessionChangeData>>(_applyingChanges);
                    // The serialized list is encoded as UTF-8 and written to the same bucket the
                    // files were synced with.
                    S3FileTransfer.PutObject(_awsClient, bucketName, metadataKey, new MemoryStream(encoding.GetBytes(changeList)), true);
                }
            }
        }

        /// <summary>
        /// Falls back to the blob name when no relative path is given and lowercases the name.
        /// List.Contains relies on SessionChangeData's equality to decide whether a record is
        /// already present.
        /// </summary>
        private void addApplyingChanges(string fileName, string blobName, string changeType)
        {
            if (string.IsNullOrEmpty(fileName))
                fileName = blobName;

            var changeData = new Jallavik.Cloud.Sync.SessionChangeData { FileName = fileName.ToLower(), ChangeType = changeType };
            if (!_applyingChanges.Contains(changeData))
                _applyingChanges.Add(changeData);
        }

        /// <summary>
        /// Maps each provider change type to the label stored in the change list; other change
        /// types add nothing. For Rename, the new blob name is the fallback when the relative path
        /// is empty.
        /// </summary>
        private void azureProvider_ApplyingChange(object sender, ApplyingBlobEventArgs e)
        {
            switch (e.ChangeType)
            {
                case ChangeType.Create:
                    addApplyingChanges(e.RelativePath, e.CurrentBlobName, "New");
                    break;
                case ChangeType.Delete:
                    addApplyingChanges(e.RelativePath, e.CurrentBlobName, "Delete");
                    break;
                case ChangeType.Rename:
                    addApplyingChanges(e.RelativePath, e.NewBlobName, "Rename");
                    break;
                case ChangeType.Update:
                    addApplyingChanges(e.RelativePath, e.CurrentBlobName, "Overwrite");
                    break;
            }
        }

        /// <summary>
        /// Only drops the client reference; no other resources are released here.
        /// </summary>
        public void Dispose()
        {
            _awsClient = null;
        }
    }
}

namespace Jallavik.Cloud.Azure.Sync
{
    /// <summary>
    /// Keeps ProgressChanged handlers in an EventHandlerList, so subscribers are stored per
    /// instance under a shared key object.
    /// </summary>
    public abstract class BlobSyncEventHandler
    {
        /// <summary>
        /// A single static key shared by all instances; each instance's own Events list holds that
        /// instance's handlers under it.
        /// </summary>
        protected static readonly object EventProgressChanged = new object();

        protected System.ComponentModel.EventHandlerList Events = new System.ComponentModel.EventHandlerList();

        public event EventHandler<BlobProgressEventArgs> ProgressChanged
        {
            add
            {
                // Events is created along with the instance, so a handler can be added here at
                // any time.
                this.Events.AddHandler(EventProgressChanged, value);
            }
            remove
            {
                this.Events.RemoveHandler(EventProgressChanged, value);
            }
        }

        /// <summary>
        /// Looks up the delegate stored under the key and invokes it on the calling thread only if
        /// one is present.
        /// </summary>
        protected virtual void OnProgressChanged(BlobProgressEventArgs e)
        {
            EventHandler<BlobProgressEventArgs> handler =
                this.Events[EventProgressChanged] as EventHandler<BlobProgressEventArgs>;
            if (handler != null)
            {
                handler(this, e);
            }
        }

        /// <summary>
        /// True when any delegate is stored under the given key in this instance's list.
        /// </summary>
        protected bool AnyEventSubscribers(object eventObject)
        {
            System.Delegate d = this.Events[eventObject];
            return !(null == d);
        }
    }
}
