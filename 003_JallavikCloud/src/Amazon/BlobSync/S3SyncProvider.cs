/*
 * Adapts an S3BlobStore to the Sync Framework's full-enumeration simple provider so a
 * SyncOrchestrator can sync blobs against another replica. Each item is identified by its blob
 * name and versioned by its last-modified time, both held as custom metadata fields.
 * EnumerateItems reports the blobs the store lists, and the framework compares them against the
 * SQL metadata store kept in the knowledge file. Insert, update and delete raise ApplyingChange,
 * then call the store, and return the stored name and time so the new version can be recorded. The
 * metadata store is opened in GetMetadataStore and closed in EndSession or at the end of
 * CleanupDeletedItems.
 */
using System ;
using System.Collections.Generic ;
using System.IO ;
using Jallavik.Cloud.Sync ;
using Jallavik.FileSync.Common ;
using Microsoft.Synchronization ;
using Microsoft.Synchronization.Files ;
using Microsoft.Synchronization.MetadataStorage ;
using Microsoft.Synchronization.SimpleProviders ;

namespace Jallavik.Cloud.Amazon.BlobSync
{
    internal class S3SyncProvider : FullEnumerationSimpleSyncProvider
    {
        /// <summary>
        /// Custom field ids shared by the schema, the enumerated items and every key dictionary the
        /// framework passes back.
        /// </summary>
        private const uint FileNameFieldId = 1 ;
        private const uint LastModifiedTimeFieldId = 2 ;
        /// <summary>
        /// Declared maximum length of the name field in the metadata schema.
        /// </summary>
        private const uint FileNameFieldLength = 255 ;

        private S3BlobStore _store ;
        private SqlMetadataStore _metadataStore ;

        private SyncId _replicaId ;
        private SyncIdFormatGroup _idFormats ;
        private string _name ;
        private string _knowledgeFileFullName ;
        private string _metadataDirectory = "" ;
        private string _replicaIdFileFullName ;

        /// <summary>
        /// Invoked without a null check, so a handler must be attached before the framework applies
        /// any change; S3SyncManager attaches one right after construction.
        /// </summary>
        public event EventHandler<ApplyingBlobEventArgs> ApplyingChange ;

        internal S3SyncProvider (string name, string metaDir, S3BlobStore store, string replicaIdFileFullName, string knowledgeFileFullName )
        {
            _name = name ;
            _store = store ;
            _metadataDirectory = metaDir ;
            _replicaIdFileFullName = replicaIdFileFullName;
            _knowledgeFileFullName = knowledgeFileFullName;
            DebugWriter.WriteLine("filesync", string.Format("The replica metadata file is: {0}",this._knowledgeFileFullName));

            // Fix the metadata ID format; this amount of space is easily sufficient
            // for all our FullEnumeration needs.
            _idFormats = new SyncIdFormatGroup ();
            _idFormats.ChangeUnitIdFormat.IsVariableLength = false ;
            _idFormats.ChangeUnitIdFormat.Length = 4 ;
            _idFormats.ItemIdFormat.IsVariableLength = false ;
            _idFormats.ItemIdFormat.Length = 24 ;
            _idFormats.ReplicaIdFormat.IsVariableLength = false ;
            // Sixteen bytes is the size of a Guid.
            _idFormats.ReplicaIdFormat.Length = 16 ;
        }

        internal S3BlobStore DataStore
        {
            get
            {
                return _store ;
            }
        }
        /// <summary>
        /// Read from the replica id file on first access and cached for the provider's lifetime.
        /// </summary>
        public SyncId ReplicaId
        {
            get
            {
                if ( _replicaId == null)
                {
                    _replicaId = SyncHelper.GetReplicaIdFromFile(_replicaIdFileFullName);
                }
                return _replicaId ;
            }
        }


        public override SyncIdFormatGroup IdFormats
        {
            get
            {
                return _idFormats ;
            }
        }


        //----------------------------------------------------------------------------------------
        /// SyncProviderBase methods provided to the Sync Item Provider Base

        /// Begin a member change tracking session.  Session beginning "commits"
        /// isolation snapshot boundary to the time when this method is called,
        /// so any changes that are committed after this method is called will
        /// not be tracked in the session before EndSession is called.
        public override void BeginSession ()
        {
        }

        /// Get the master MetadataStore
        public override MetadataStore GetMetadataStore (out SyncId replicaId, out System.Globalization.CultureInfo culture)
        {
            // Opens or creates the knowledge-file store on every call and returns it for the
            // framework to use until EndSession closes it.
            InitializeMetadataStore ();
            replicaId = ReplicaId ;
            culture = System.Globalization.CultureInfo.CurrentCulture;
            return _metadataStore ;
        }


        //----------------------------------------------------------------------------------------
        /// SimpleSyncProviderBase required members

        public override short ProviderVersion
        {
            get
            {
                return 1 ;
            }
        }

        /// <summary>
        /// The identity rule uses only the name field, so a blob under a new name is a different
        /// item. The same name with a different time counts as a changed version of the same item.
        /// </summary>
        public override ItemMetadataSchema MetadataSchema
        {
            get
            {
                return new ItemMetadataSchema (
                    new CustomFieldDefinition[]
                    {
                        new CustomFieldDefinition (FileNameFieldId, typeof (string), FileNameFieldLength),
                        new CustomFieldDefinition (LastModifiedTimeFieldId, typeof (ulong))
                    }, new IdentityRule[]
                    {
                        new IdentityRule (new uint[1] { FileNameFieldId })
                    }
                    );
            }
        }

        /// <summary>
        /// Lists the whole store on every session. Items missing from the list are treated as
        /// deleted by the full-enumeration provider.
        /// </summary>
        public override void EnumerateItems (FullEnumerationContext context)
        {
            var items = DataStore.ListBlobs();
            context.ReportItems (items) ;
        }


        public override object LoadChangeData (ItemFieldDictionary keyAndExpectedVersion, IEnumerable<SyncId> changeUnitsToLoad, RecoverableErrorReportingContext recoverableErrorReportingContext)
        {
            IDictionary<uint, ItemField> key = keyAndExpectedVersion ;
            var blobName = key[FileNameFieldId].Value as string ;
            // The time is stored as ToBinary's long cast to ulong and cast back through long. In
            // the default unchecked context this round-trips negative values: -5 becomes
            // 18446744073709551611, then -5 again.
            DateTime lastModified = DateTime.FromBinary ((long) (ulong) key[LastModifiedTimeFieldId].Value) ;

            object result = null;
            try
            {
                // On ApplicationException a recoverable error is recorded and null is returned for
                // this item.
                result = DataStore.GetFileRetriever(blobName, lastModified);
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData(ex));
            }
            return result ;

        }

        /// <summary>
        /// The event fires before the upload, so the change is recorded even if the insert later
        /// fails. A directory is inserted with a null stream.
        /// </summary>
        public override void InsertItem (object itemData, IEnumerable<SyncId> changeUnitsToCreate, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem)
        {
            IFileDataRetriever customItemData = (IFileDataRetriever)itemData ;
            var path = customItemData.RelativeDirectoryPath;

            keyAndUpdatedVersion = null ;
            commitKnowledgeAfterThisItem = false ;

            // Send Event that provider is beginning to insert an item.
            var changeArgs = new ApplyingBlobEventArgs(ChangeType.Create, customItemData.FileData.Name, "", customItemData.FileData.RelativePath);
            ApplyingChange(this, changeArgs);

            try
            {
                Stream stream = null;
                if (!customItemData.FileData.IsDirectory)
                    stream = customItemData.FileStream;

                SyncedBlobAttributes uploadedBlob = DataStore.InsertFile(customItemData.FileData, customItemData.RelativeDirectoryPath, stream);

                // The new version uses the name and time the store returns, not the incoming
                // file's values. If the insert threw, keyAndUpdatedVersion stays null.
                keyAndUpdatedVersion = new ItemFieldDictionary
                {
                    new ItemField(FileNameFieldId, typeof (string), uploadedBlob._name),
                    new ItemField(LastModifiedTimeFieldId, typeof(ulong), (ulong)uploadedBlob._lastModifiedTime.ToBinary())
                };
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData (ex));
            }
        }
        

        public override void UpdateItem (object itemData, IEnumerable<SyncId> changeUnitsToUpdate, ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem)
        {
            keyAndUpdatedVersion = null ;
            commitKnowledgeAfterThisItem = false ;

            IFileDataRetriever customItemData = (IFileDataRetriever)itemData ;
            IDictionary<uint, ItemField> key = keyAndExpectedVersion ;
            DateTime lastModified = DateTime.FromBinary ((long) (ulong)key[LastModifiedTimeFieldId].Value) ;
            string blobName = (string)key[FileNameFieldId].Value ;
            try {
            Stream stream = null;
                if (!customItemData.FileData.IsDirectory)
                    stream = customItemData.FileStream;

                // Comparing the blob name the framework knows with the name built from the file's
                // current path decides between a rename and an overwrite.
                var newBlobName = CreateNewName(customItemData.FileData);
            SyncedBlobAttributes uploadedBlob;

                // Sync databse records for OVERWRITE are dependent on current knowledge data. 
                // And for File move case, we need to rename the blob again even it's already renamed by azure provider when the kownledge doesn't know this item yet. 
                if (SyncHelper.IsMoveOrRename(blobName, newBlobName))
                {
                    var changeArgs = new ApplyingBlobEventArgs(ChangeType.Rename, blobName, newBlobName, customItemData.FileData.RelativePath);
                    ApplyingChange(this, changeArgs);

                    // File blob doesn't support move between containers.  We have to copy & delete blobs in the original container.
                    // We don't want to maintain more than one version of items.
                    DataStore.DeleteFile(blobName, lastModified);
                    uploadedBlob = DataStore.InsertFile(customItemData.FileData, customItemData.RelativeDirectoryPath, stream);
                }
                else
                {
                    // A null or empty relative path is passed on as an empty string.
                    var changeArgs = new ApplyingBlobEventArgs(ChangeType.Update,
                        customItemData.FileData.Name, "",
                        string.IsNullOrEmpty(customItemData.FileData.RelativePath) ?
                        "" : customItemData.FileData.RelativePath );
                    ApplyingChange(this, changeArgs);

                    // Overwrites under the existing blob name, passing the expected last-modified
                    // time to the store.
                    uploadedBlob = DataStore.UpdateFile(blobName, customItemData.FileData, customItemData.RelativeDirectoryPath, stream, lastModified);
                }

                keyAndUpdatedVersion = new ItemFieldDictionary
                {
                    new ItemField(FileNameFieldId, typeof (string), uploadedBlob._name),
                    new ItemField(LastModifiedTimeFieldId, typeof(ulong), (ulong)uploadedBlob._lastModifiedTime.ToBinary())
                };
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData (ex));
            }
            // Knowledge is not committed after each item here.
            commitKnowledgeAfterThisItem = false;
        }


        /// <summary>
        /// The delete event fires before the store call, so it is recorded even when the delete
        /// fails.
        /// </summary>
        public override void DeleteItem (ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out bool commitKnowledgeAfterThisItem)
        {
            commitKnowledgeAfterThisItem = false ;
            IDictionary<uint, ItemField> key = keyAndExpectedVersion ;
            string blobName = (string)key[FileNameFieldId].Value ;

            // Send Event that provider is beginning to delete an item.
            var changeArgs = new ApplyingBlobEventArgs(ChangeType.Delete, blobName);
            ApplyingChange(this, changeArgs);

            DateTime lastModified = DateTime.FromBinary ((long)(ulong)key[LastModifiedTimeFieldId].Value) ;
            try
            {
                DataStore.DeleteFile(blobName, lastModified);
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData (ex)) ;
            }
        }


        public override void EndSession ()
        {
            // BeginSession does nothing, so the store opened in GetMetadataStore stays open until
            // this call closes it.
            CloseMetadataStore();
        }


        /// <summary>
        /// Used only when the constructor was given an empty directory. It falls back to a folder
        /// under LOCALAPPDATA, adding a trailing backslash if missing, and creates that folder.
        /// </summary>
        private string MetadataDirectory
        {
            get
            {
                if (this._metadataDirectory == "")
                {
                    string localStoreDirectory = System.Environment.GetEnvironmentVariable ("LOCALAPPDATA");
                    if (localStoreDirectory.Substring(localStoreDirectory.Length - 1) != "\\")
                        localStoreDirectory = localStoreDirectory + "\\";
                    localStoreDirectory = localStoreDirectory + "AzureSyncConsole\\";
                    this._metadataDirectory = localStoreDirectory;

                    // Create the directory if it doesn't exist
                    System.IO.Directory.CreateDirectory(localStoreDirectory);
                }
                return this._metadataDirectory;
            }
        }





        // Build the blob name of a file from the store's root path and the file's relative path
        private string CreateNewName (FileData fileData) 
        {
            // Example: with root path site and relative path Images\Logo.PNG the name is
            // site/images/logo.png. Case differences alone therefore never make a file look
            // renamed.
            return DataStore.GetRootPath() + "/" + fileData.RelativePath.Replace("\\","/").ToLower();
        }

        private void InitializeMetadataStore ()
        {
            // Reading ReplicaId first makes sure the id file has been loaded before the store is
            // created or opened.
            var replicaId = ReplicaId;
            if (!File.Exists (_knowledgeFileFullName))
            {
                // The knowledge file is created on the first session and reopened on later ones.
                _metadataStore = SqlMetadataStore.CreateStore (_knowledgeFileFullName);
            }
            else
            {
                _metadataStore = SqlMetadataStore.OpenStore (_knowledgeFileFullName);
            }
        }

        private void CloseMetadataStore ()
        {
            // Dispose underlying Metadata store explicitly
            if (_metadataStore != null)
            {
                _metadataStore.Dispose();
                // Cleared so a later InitializeMetadataStore opens a fresh store and a second
                // close does nothing.
                _metadataStore = null;
            }
        }

        // Perform cleanup of the tombstones in the database according to the timespan.
        // For example, passing TimeSpan.Zero means the tombstones will be removed immediately.
        // It is recommended to use a time span longer than the sync interval so that the synchronization 
        // integrity can be protected.
        internal void CleanupDeletedItems(TimeSpan timespan)
        {
            // Open metadata store.. 
            InitializeMetadataStore();

            // Perform the cleanup jobs..
            SimpleSyncServices syncServices = new SimpleSyncServices(_idFormats, _metadataStore, ReplicaId, System.Globalization.CultureInfo.CurrentCulture, 0);
            // Uses the same id formats and replica id as a normal session so the cleanup matches
            // the stored item records.
            syncServices.CleanupDeletedItems(timespan);

            // Close metadata store
            CloseMetadataStore();

            return ;
        }

    }

}
