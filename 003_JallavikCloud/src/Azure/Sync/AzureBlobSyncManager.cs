/*
 * Synchronizes a local folder with an Azure blob container through the Microsoft Sync Framework,
 * pairing a FileSyncProvider for the local side with an AzureBlobSyncProvider for the container.
 * Synchronize resolves metadata paths and replica ids, makes sure the container exists, detects
 * local changes, then runs a SyncOrchestrator in the requested direction. While it runs, the Azure
 * provider's ApplyingChange events are recorded in a list that GetApplyingChanges exposes
 * afterwards. For the template container, a non-empty list is serialized and uploaded as a new
 * blob into a metadata container.
 */
using Microsoft.Synchronization.Files;
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using Microsoft.WindowsAzure;
using Microsoft.WindowsAzure.StorageClient;
using Jallavik.Cloud.Sync;
using Microsoft.Synchronization;
using Jallavik.FileSync.Common;
using Jallavik.WindowsServices.Common;
using Jallavik.Cloud.Common;

namespace Jallavik.Cloud.Azure.Sync
{

    public sealed class AzureBlobSyncManager : BlobSyncEventHandler, IBlobSyncService, IDisposable
    {
        /// <summary>
        /// Holds pathToSync only while the orchestrator runs; the finally block in Synchronize
        /// resets it to empty.
        /// </summary>
        string _eventingPath = string.Empty;
        private CloudStorageAccount _storageAccount;

        /// <summary>
        /// Shared across calls: Synchronize clears it at the start of each run, so callers must
        /// read or copy it before the next run.
        /// </summary>
        private List<SessionChangeData> _applyingChanges;
        /// <summary>
        /// Any failure while building the account is replaced by a plain Exception with a fixed
        /// message. The credentials are also kept so AzureStorageHelper can be created later.
        /// </summary>
        public AzureBlobSyncManager(string accountName, string accountKey, bool useHttps = false)
        {
            _applyingChanges = new List<SessionChangeData>();
            try
            {
                _accountName = accountName;
                _accountKey = accountKey;

                _storageAccount = new CloudStorageAccount(new StorageCredentialsAccountAndKey(accountName, accountKey), useHttps);
            }
            catch
            {
                throw new Exception("Unable to attach the container");
            }
        }

        #region Global Variables


        private string _accountName= string.Empty;

        private string _accountKey= string.Empty;
        private Guid _replicaId = Guid.Empty;
        private string _knowledgeFileName;
        private string _knowledgeFileFullName;
        private string _syncReplicaIdFileFullName;
        private string _jallavikReplicaIdFileFullName;

        #endregion

        /// <summary>
        /// Returns the live list rather than a copy, so its contents change when Synchronize runs
        /// again.
        /// </summary>
        public List<SessionChangeData> GetApplyingChanges()
        {
            return _applyingChanges;
        }

       
        /// <summary>
        /// Uses FetchAttributes as an existence test. Only on a not-found error is the container
        /// created. Unless it is named in GlobalVariable.PrivateContainers, it is then given
        /// container-level public access. Existing containers keep their permissions, and other
        /// storage errors are ignored.
        /// </summary>
        private void SetBlobContainer(string containerAddress)
        {
            CloudBlobClient blobClient = CloudStorageAccountStorageClientExtensions.CreateCloudBlobClient(_storageAccount);
            CloudBlobContainer container = blobClient.GetContainerReference(containerAddress);

            #region Set permissions for creating container
            try
            {
                container.FetchAttributes();
            }
            catch (StorageClientException ex)
            {
                // Either the storage error code or the HTTP 404 status counts as a missing
                // container.
                if (((StorageException)ex).ErrorCode == StorageErrorCode.ContainerNotFound || ((StorageException)ex).StatusCode == HttpStatusCode.NotFound)
                {
                    container.CreateIfNotExist();

                    if (!GlobalVariable.PrivateContainers.Contains(containerAddress))
                    {
                        BlobContainerPermissions perm = container.GetPermissions();
                        perm.PublicAccess = BlobContainerPublicAccessType.Container;
                        container.SetPermissions(perm);
                    }
                }

            }
            #endregion
        }



        public void Synchronize(BasicSyncProfile profileActions, string pathToSync, string containerAddress, string resourceFolderType, BlobSyncDirection direction)
        {
            // The two requests differ only in their container part (the host name for the local
            // side, containerAddress for Azure), which gives each side its own metadata path.
            BlobSyncRequest clientSideRequest = new BlobSyncRequest(pathToSync, _accountName, ServiceConfiguration.GetHostName(), "blob.core.windows.net");
            BlobSyncRequest azureSideRequest = new BlobSyncRequest(pathToSync, _accountName, containerAddress, "blob.core.windows.net");
            string syncType = resourceFolderType;

            #region Get the metadata path
            SyncHelper.ValidateDirectoryPath(clientSideRequest);
            SyncHelper.ValidateDirectoryPath(azureSideRequest);

            /*Should not first time two ways*/
            bool blobIdFileNotExist = System.IO.File.Exists(azureSideRequest.MetadataPath
                                                          + "\\blobsync.id") == false;

            // A two-way run counts as the first one when blobsync.id is absent from the Azure-side
            // metadata folder. AzureBlobStore receives this flag.
            bool isTwoWaysFirstTime =  blobIdFileNotExist && direction == BlobSyncDirection.TwoWays;

            #endregion
            // The container must exist before the store and provider touch it.
            this.SetBlobContainer(containerAddress);

            //Clear the previous changes
            if (_applyingChanges != null)
            {
                _applyingChanges.Clear();
            }
            AzureBlobStore blobClientStore = new AzureBlobStore(containerAddress, pathToSync, _storageAccount, isTwoWaysFirstTime);
            AzureBlobSyncProvider azureProvider = null;

            List<string> systemContainers = new List<string>(new string[] { "assets",
                                                                            "privateassets",
                                                                            "uploadedfiles",
                                                                            "uploadedimages"
                                                                            });

            FileSyncProvider clientSync = null;
            List<string> excludeDirList = null;
            List<string> excludeFileList = null;
            FileSyncScopeFilter fileFilter = null;
            // A filter is built only for the template container; for any other container,
            // fileFilter stays null and nothing is excluded. The template name is not among the
            // four system containers, so the inner branch always runs here. It excludes those
            // folders plus the fixed directory names and the global extension and DLL lists.
            if (containerAddress == "ektronwad-sync-template")
            {
                if (!systemContainers.Contains(containerAddress))
                {
                    excludeDirList = new List<string>();
                    excludeDirList.AddRange("azuredeploy,.svn,workarea,latestchanges,obj,TellaraSyncStatus".Split(new char[] { ',' }));
                    excludeDirList.AddRange(systemContainers);

                    excludeFileList = new List<string>();
                    excludeFileList.AddRange(GlobalVariable.TemplateExtensionExcludeList);
                    excludeFileList.AddRange(GlobalVariable.CurrentCMSDllList);
                }

                // Zero means no attribute-based exclusion, and a null include list means every
                // remaining file is in scope.
                fileFilter = new FileSyncScopeFilter(excludeFileList,
                                                    excludeDirList, 0, null);
            }
            try
            {
                KnowledgeFileHelper.GetIdFileName(pathToSync, syncType, profileActions); //check if the file is there
                // Both id files live in the local metadata folder: the plain one supplies the
                // replica id, and the "mssync_" one is handed to the Azure provider. The knowledge
                // file name is derived from the replica id. Both providers end up pointing at the
                // same knowledge file path.
                _jallavikReplicaIdFileFullName = clientSideRequest.MetadataPath + "\\" + KnowledgeFileHelper.GetIdFileName(pathToSync, syncType, profileActions);
                _syncReplicaIdFileFullName = clientSideRequest.MetadataPath + "\\mssync_" + KnowledgeFileHelper.GetIdFileName(pathToSync, syncType, profileActions);
                _replicaId = SyncHelper.GetReplicaId(_jallavikReplicaIdFileFullName);
                DebugWriter.WriteLine("filesync", String.Format("The jallavik replica id is: {0}", _replicaId), 1, 120, new object[0]);
                _knowledgeFileName = KnowledgeFileHelper.GetKnowledgeFileName(_replicaId);
                DebugWriter.WriteLine("filesync", String.Format("The knowledge file name is: {0}", _knowledgeFileName), 1, 123, new object[0]);
                _knowledgeFileFullName = clientSideRequest.MetadataPath + "\\" + _knowledgeFileName;
                azureProvider = new AzureBlobSyncProvider(containerAddress, azureSideRequest.MetadataPath, blobClientStore, _syncReplicaIdFileFullName, _knowledgeFileFullName);
                // Subscribed before orchestration so every change the Azure provider applies is
                // recorded through addApplyingChanges.
                azureProvider.ApplyingChange += new EventHandler<ApplyingBlobEventArgs>(azureProvider_ApplyingChange);

                // CompareFileStreams makes the provider detect changes by comparing file contents,
                // not only timestamps and sizes.
                clientSync = new FileSyncProvider(_replicaId, pathToSync,
                                                  fileFilter,
                /*not backing up any content*/ FileSyncOptions.CompareFileStreams,
                                                 clientSideRequest.MetadataPath, _knowledgeFileName,
                                                 clientSideRequest.TempDirectoryPath, clientSideRequest.ConflictLosserPath);

                //Detect the changes
                clientSync.DetectChanges();
            }
            catch (ArgumentException)
            {
                throw;
            }

            try
            {
                _eventingPath = pathToSync;
                SyncOrchestrator orchestrator = new SyncOrchestrator();
                orchestrator.LocalProvider = clientSync;
                orchestrator.RemoteProvider = azureProvider;
                // Maps BlobSyncDirection to the orchestrator's direction, with the local provider
                // as LocalProvider and Azure as RemoteProvider.
                orchestrator.Direction = SyncHelper.GetDirectionOrder(direction);
                orchestrator.Synchronize();
            }

            catch
            {
                throw;
            }
            finally
            {
                _eventingPath = "";
                // Disposing here releases the local provider even when orchestration throws. If
                // provider setup failed, the method has already exited before this point.
                clientSync.Dispose();
            }

            //write the applied changes to the metadata container
            var encoding = System.Text.Encoding.UTF8;
            // A record is written only when changes were applied and the target is the template
            // container.
            if (_applyingChanges.Count > 0)
            {
                var messageContent = Serializer.Serialize<List<SessionChangeData>>(_applyingChanges);
                AzureStorageHelper azureStorageHelper = new AzureStorageHelper(_accountName, _accountKey);

                if(containerAddress == "ektronwad-sync-template")
                {
                    azureStorageHelper.CreateDefaultContainerIfNotExists();

                    // Ensures the metadata container exists, made public unless listed as private.
                    // The new Guid as blob name means each run adds a separate record instead of
                    // overwriting one.
                    SetBlobContainer("ektronwad-sync-metadata");
                    azureStorageHelper.UploadStream(new MemoryStream(encoding.GetBytes(messageContent)), "ektronwad-sync-metadata", 
                        Guid.NewGuid().ToString());
                }
            }
            
        }

        /// <summary>
        /// Records one applied change. When no relative path is supplied, the blob name is used
        /// instead, and names are lowercased, so "Docs/A.txt" is stored as "docs/a.txt". The
        /// Contains check relies on SessionChangeData's own equality, which decides whether repeats
        /// are dropped.
        /// </summary>
        private void addApplyingChanges(string fileName, string blobName, string changeType)
        {
            if (String.IsNullOrEmpty(fileName))
            {
                fileName = blobName;
            }

            SessionChangeData sessionChange = new SessionChangeData()
                                             {
                                                 FileName = fileName.ToLower(),
                                                 ChangeType = changeType
                                             };

            if (!_applyingChanges.Contains(sessionChange))
            {
                _applyingChanges.Add(sessionChange);
            }
        }

        #region Eventing
        /// <summary>
        /// Translates sync change types into the labels stored in the record: Create to "New",
        /// Delete to "Delete", Rename to "Rename", and Update to "Overwrite". A rename falls back
        /// to the new blob name, the other types to the current one. Any other change type is not
        /// recorded.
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
                default:
                    break;
            }

        }
        #endregion
        #region Disposing
        /// <summary>
        /// Only drops the account reference; no other resource is held by this class.
        /// </summary>
        public void Dispose()
        {
            _storageAccount = null;
        }
        #endregion
    }
}
