/*
 * Presents one blob container to a full-enumeration sync session. Each session the framework calls
 * GetMetadataStore, then EnumerateItems, which reports every blob's name as key and last-modified
 * time as version. The framework compares these with the knowledge file to find changes. Outgoing
 * changes are read through LoadChangeData. Incoming ones go through InsertItem, UpdateItem and
 * DeleteItem, each raising ApplyingChange before calling AzureBlobStore. An ApplicationException
 * is recorded as a recoverable error for that item rather than ending the session, and EndSession
 * disposes the metadata store opened for it.
 */
using System;
using System.Collections.Generic;
using System.IO;
using Jallavik.Cloud.Sync;
using Jallavik.FileSync.Common;
using Microsoft.Synchronization;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.MetadataStorage;
using Microsoft.Synchronization.SimpleProviders;

namespace Jallavik.Cloud.Azure.Sync
{
    /// <summary>
    /// Remote-side provider of a blob container for a full-enumeration sync: the container is listed
    /// on every session, and each change applied to it is announced through ApplyingChange before
    /// the blob is written or deleted. The Azure twin of the S3 sync provider.
    /// </summary>
    internal class AzureBlobSyncProvider : FullEnumerationSimpleSyncProvider
    {
        /// <summary>
        /// These ids must match the 1u and 2u that AzureBlobStore.ListBlobs uses, since
        /// MetadataSchema, Name, Version and Key all read the same fields.
        /// </summary>
        private const uint FileNameFieldId = 1;
        private const uint LastModifiedTimeFieldId = 2;
        private const uint FileNameFieldLength = 255;

        private readonly AzureBlobStore _store;
        private readonly SyncIdFormatGroup _idFormats;
        private readonly string _replicaIdFileFullName;
        private readonly string _knowledgeFileFullName;
        private SyncId _replicaId;
        private SqlMetadataStore _metadataStore;

        public event EventHandler<ApplyingBlobEventArgs> ApplyingChange;

        internal AzureBlobSyncProvider(string containerName, string metaDir, AzureBlobStore store, string replicaIdFileFullName, string knowledgeFileFullName)
        {
            _store = store;
            _replicaIdFileFullName = replicaIdFileFullName;
            _knowledgeFileFullName = knowledgeFileFullName;
            DebugWriter.WriteLine("filesync", string.Format("The replica metadata file is: {0}", _knowledgeFileFullName));

            // Fixed-length id formats: 4-byte change-unit ids, 24-byte item ids and 16-byte
            // replica ids.
            _idFormats = new SyncIdFormatGroup();
            _idFormats.ChangeUnitIdFormat.IsVariableLength = false;
            _idFormats.ChangeUnitIdFormat.Length = 4;
            _idFormats.ItemIdFormat.IsVariableLength = false;
            _idFormats.ItemIdFormat.Length = 24;
            _idFormats.ReplicaIdFormat.IsVariableLength = false;
            _idFormats.ReplicaIdFormat.Length = 16;
        }

        public SyncId ReplicaId
        {
            get
            {
                // Read from file on first use, then cached for the provider's lifetime.
                if (_replicaId == null)
                {
                    _replicaId = SyncHelper.GetReplicaIdFromFile(_replicaIdFileFullName);
                }

                return _replicaId;
            }
        }

        public override SyncIdFormatGroup IdFormats
        {
            get { return _idFormats; }
        }

        public override short ProviderVersion
        {
            get { return 1; }
        }

        /// <summary>The blob name identifies an item; its last-modified time is its version.</summary>
        public override ItemMetadataSchema MetadataSchema
        {
            get
            {
                // Identity rests on the name field alone, so a blob with a new time is the same
                // item in a new version.
                return new ItemMetadataSchema(
                    new[]
                    {
                        new CustomFieldDefinition(FileNameFieldId, typeof(string), FileNameFieldLength),
                        new CustomFieldDefinition(LastModifiedTimeFieldId, typeof(ulong)),
                    },
                    new[] { new IdentityRule(new[] { FileNameFieldId }) });
            }
        }

        public override void BeginSession()
        {
        }

        public override void EndSession()
        {
            // Disposing and clearing lets the next GetMetadataStore reopen the file; without a
            // prior GetMetadataStore this does nothing.
            if (_metadataStore != null)
            {
                _metadataStore.Dispose();
                _metadataStore = null;
            }
        }

        /// <summary>Opens the knowledge file of the container, creating it on the first sync.</summary>
        public override MetadataStore GetMetadataStore(out SyncId replicaId, out System.Globalization.CultureInfo culture)
        {
            replicaId = ReplicaId;
            culture = System.Globalization.CultureInfo.CurrentCulture;
            // Created on the first sync and reopened afterwards, so knowledge persists between
            // runs.
            _metadataStore = File.Exists(_knowledgeFileFullName) ? SqlMetadataStore.OpenStore(_knowledgeFileFullName) : SqlMetadataStore.CreateStore(_knowledgeFileFullName);
            return _metadataStore;
        }

        public override void EnumerateItems(FullEnumerationContext context)
        {
            // The whole container is listed each session; added, changed and deleted items are
            // found by comparing this list with the stored metadata.
            context.ReportItems(_store.ListBlobs());
        }

        public override object LoadChangeData(ItemFieldDictionary keyAndExpectedVersion, IEnumerable<SyncId> changeUnitsToLoad, RecoverableErrorReportingContext recoverableErrorReportingContext)
        {
            try
            {
                // The expected version lets GetFileRetriever refuse a blob changed since
                // enumeration; on failure null is returned with the error recorded for this
                // change.
                return _store.GetFileRetriever(Name(keyAndExpectedVersion), Version(keyAndExpectedVersion));
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData(ex));
                return null;
            }
        }

        public override void InsertItem(object itemData, IEnumerable<SyncId> changeUnitsToCreate, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem)
        {
            var file = (IFileDataRetriever)itemData;
            keyAndUpdatedVersion = null;
            commitKnowledgeAfterThisItem = false;
            // Raised before the upload, so handlers see the change even when the write then fails.
            ApplyingChange(this, new ApplyingBlobEventArgs(ChangeType.Create, file.FileData.Name, "", file.FileData.RelativePath));
            try
            {
                // Folders get no stream; the returned name and server time become the stored key
                // and version, while on failure keyAndUpdatedVersion stays null.
                keyAndUpdatedVersion = Key(_store.InsertFile(file.FileData, file.RelativeDirectoryPath, file.FileData.IsDirectory ? null : file.FileStream));
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData(ex));
            }
        }

        /// <summary>A file whose name changed is moved: its old blob is deleted and a new one written; otherwise the blob is overwritten.</summary>
        public override void UpdateItem(object itemData, IEnumerable<SyncId> changeUnitsToUpdate, ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out ItemFieldDictionary keyAndUpdatedVersion, out bool commitKnowledgeAfterThisItem)
        {
            var file = (IFileDataRetriever)itemData;
            keyAndUpdatedVersion = null;
            commitKnowledgeAfterThisItem = false;
            string blobName = Name(keyAndExpectedVersion);
            DateTime lastModified = Version(keyAndExpectedVersion);
            // Built like AzureBlobStore.BlobName, so the two names are comparable: "Docs\a.TXT"
            // gives "docs/a.txt".
            string newBlobName = file.FileData.RelativePath.Replace("\\", "/").ToLower();
            Stream stream = file.FileData.IsDirectory ? null : file.FileStream;
            try
            {
                SyncedBlobAttributes uploaded;
                // The blob name is the key, so a move or rename cannot overwrite in place: the old
                // blob is deleted and the file inserted under its new name.
                if (SyncHelper.IsMoveOrRename(blobName, newBlobName))
                {
                    ApplyingChange(this, new ApplyingBlobEventArgs(ChangeType.Rename, blobName, newBlobName, file.FileData.RelativePath));
                    _store.DeleteFile(blobName, lastModified);
                    uploaded = _store.InsertFile(file.FileData, file.RelativeDirectoryPath, stream);
                }
                else
                {
                    ApplyingChange(this, new ApplyingBlobEventArgs(ChangeType.Update, file.FileData.Name, "", file.FileData.RelativePath ?? ""));
                    // Otherwise the same blob is rewritten, guarded by the expected last-modified
                    // time.
                    uploaded = _store.UpdateFile(blobName, file.FileData, file.RelativeDirectoryPath, stream, lastModified);
                }

                // Storing the server's new time as the version means the next enumeration sees no
                // change for this item.
                keyAndUpdatedVersion = Key(uploaded);
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData(ex));
            }
        }

        public override void DeleteItem(ItemFieldDictionary keyAndExpectedVersion, RecoverableErrorReportingContext recoverableErrorReportingContext, out bool commitKnowledgeAfterThisItem)
        {
            commitKnowledgeAfterThisItem = false;
            string blobName = Name(keyAndExpectedVersion);
            // The event carries only the blob name for a delete.
            ApplyingChange(this, new ApplyingBlobEventArgs(ChangeType.Delete, blobName));
            try
            {
                _store.DeleteFile(blobName, Version(keyAndExpectedVersion));
            }
            catch (ApplicationException ex)
            {
                recoverableErrorReportingContext.RecordRecoverableErrorForChange(new RecoverableErrorData(ex));
            }
        }

        private static string Name(ItemFieldDictionary key)
        {
            return (string)key[FileNameFieldId].Value;
        }

        private static DateTime Version(ItemFieldDictionary key)
        {
            // Reverses the encoding of ListBlobs and Key: the ulong is cast back to long and
            // DateTime.FromBinary restores the value.
            return DateTime.FromBinary((long)(ulong)key[LastModifiedTimeFieldId].Value);
        }

        private static ItemFieldDictionary Key(SyncedBlobAttributes blob)
        {
            // Same field layout as ListBlobs reports, so items written here match the next
            // listing.
            return new ItemFieldDictionary
            {
                new ItemField(FileNameFieldId, typeof(string), blob._name),
                new ItemField(LastModifiedTimeFieldId, typeof(ulong), (ulong)blob._lastModifiedTime.ToBinary()),
            };
        }
    }
}
