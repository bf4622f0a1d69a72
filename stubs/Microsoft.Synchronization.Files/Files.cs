// Stand-in for Microsoft Sync Framework 2.1 (Microsoft.Synchronization.Files; built with EXTENDED, also
// Microsoft.Synchronization.Files.Extended, the same types): a plain stand-in with
// the types and members the project's sync code calls. The file provider counts the files of its
// folder when asked to detect changes and sends an empty last batch: it copies no files itself.
using System;
using System.Collections.Generic;
using System.IO;
#if EXTENDED
using Microsoft.Synchronization.Extended;

namespace Microsoft.Synchronization.Files.Extended
#else
using Microsoft.Synchronization;

namespace Microsoft.Synchronization.Files
#endif
{
    [Flags]
    public enum FileSyncOptions : uint
    {
        None = 0,
        ExplicitDetectChanges = 2,
        RecycleDeletedFiles = 4,
        RecyclePreviousFileOnUpdates = 8,
        RecycleConflictLoserFiles = 16,
        CompareFileStreams = 32,
        RecycleOverwrittenFiles = 64
    }

    public enum SkipReason { Unknown = 0, UnreadableFile = 1, ApplicationRequest = 2, ForceError = 3 }

    public enum ChangeType { Create = 0, Update, Delete, Rename, Overwrite, New }

    /// <summary>The metadata of a file or folder.</summary>
    [Serializable]
    public class FileData
    {
        public FileData(string relativePath, FileAttributes attributes, DateTime creationTime, DateTime lastAccessTime, DateTime lastWriteTime, long size)
        {
            RelativePath = relativePath;
            Name = Path.GetFileName(relativePath);
            Attributes = attributes;
            CreationTime = creationTime;
            LastAccessTime = lastAccessTime;
            LastWriteTime = lastWriteTime;
            Size = size;
        }

        public string Name { get; private set; }
        public string RelativePath { get; private set; }
        public FileAttributes Attributes { get; private set; }
        public DateTime CreationTime { get; private set; }
        public DateTime LastAccessTime { get; private set; }
        public DateTime LastWriteTime { get; private set; }
        public long Size { get; private set; }
        public bool IsDirectory { get { return (Attributes & FileAttributes.Directory) == FileAttributes.Directory; } }
    }

    /// <summary>Which files and folders a file sync includes.</summary>
    [Serializable]
    public class FileSyncScopeFilter
    {
        public FileSyncScopeFilter()
        {
            FileNameExcludes = new List<string>();
            FileNameIncludes = new List<string>();
            SubdirectoryExcludes = new List<string>();
        }

        public FileSyncScopeFilter(IEnumerable<string> fileNameExcludes, IEnumerable<string> subdirectoryExcludes, FileAttributes attributeExcludeMask, IEnumerable<string> fileNameIncludes)
        {
            FileNameExcludes = new List<string>(fileNameExcludes ?? new string[0]);
            SubdirectoryExcludes = new List<string>(subdirectoryExcludes ?? new string[0]);
            AttributeExcludeMask = attributeExcludeMask;
            FileNameIncludes = new List<string>(fileNameIncludes ?? new string[0]);
        }

        public IList<string> FileNameExcludes { get; private set; }
        public IList<string> FileNameIncludes { get; private set; }
        public IList<string> SubdirectoryExcludes { get; private set; }
        public FileAttributes AttributeExcludeMask { get; set; }
    }

    public class ApplyingChangeEventArgs : EventArgs
    {
        public ApplyingChangeEventArgs(ChangeType changeType, FileData currentFileData, FileData newFileData)
        {
            ChangeType = changeType;
            CurrentFileData = currentFileData;
            NewFileData = newFileData;
        }

        public ChangeType ChangeType { get; private set; }
        public FileData CurrentFileData { get; private set; }
        public FileData NewFileData { get; private set; }
        public bool SkipChange { get; set; }
    }

    public class AppliedChangeEventArgs : EventArgs
    {
        public AppliedChangeEventArgs(ChangeType changeType, string oldFilePath, string newFilePath)
        {
            ChangeType = changeType;
            OldFilePath = oldFilePath;
            NewFilePath = newFilePath;
        }

        public ChangeType ChangeType { get; private set; }
        public string OldFilePath { get; private set; }
        public string NewFilePath { get; private set; }
    }

    public class SkippedChangeEventArgs : EventArgs
    {
        public SkippedChangeEventArgs(ChangeType changeType, string currentFilePath, string newFilePath, SkipReason skipReason, Exception exception)
        {
            ChangeType = changeType;
            CurrentFilePath = currentFilePath;
            NewFilePath = newFilePath;
            SkipReason = skipReason;
            Exception = exception;
        }

        public ChangeType ChangeType { get; private set; }
        public string CurrentFilePath { get; private set; }
        public string NewFilePath { get; private set; }
        public SkipReason SkipReason { get; private set; }
        public Exception Exception { get; private set; }
    }

    public class SkippedFileDetectEventArgs : EventArgs
    {
        public SkippedFileDetectEventArgs(string filePath, Exception exception) : this(filePath, exception, SkipReason.UnreadableFile) { }

        public SkippedFileDetectEventArgs(string filePath, Exception exception, SkipReason skipReason)
        {
            FilePath = filePath;
            Exception = exception;
            SkipReason = skipReason;
        }

        public string FilePath { get; private set; }
        public Exception Exception { get; private set; }
        public SkipReason SkipReason { get; private set; }
    }

    public class DetectingChangesEventArgs : EventArgs
    {
        public DetectingChangesEventArgs(string directoryPath) { DirectoryPath = directoryPath; }
        public string DirectoryPath { get; private set; }
    }

    public class DetectedChangesEventArgs : EventArgs
    {
        public DetectedChangesEventArgs(long totalFileSize, uint totalFilesFound, uint totalDirectoriesFound)
        {
            TotalFileSize = totalFileSize;
            TotalFilesFound = totalFilesFound;
            TotalDirectoriesFound = totalDirectoriesFound;
        }

        public long TotalFileSize { get; private set; }
        public uint TotalFilesFound { get; private set; }
        public uint TotalDirectoriesFound { get; private set; }
    }

    public class CopyingFileEventArgs : EventArgs
    {
        public CopyingFileEventArgs(string filePath, int percentCopied)
        {
            FilePath = filePath;
            PercentCopied = percentCopied;
        }

        public string FilePath { get; private set; }
        public int PercentCopied { get; private set; }
    }

    /// <summary>The data of one file change: its metadata, where it is, and its content.</summary>
    public interface IFileDataRetriever
    {
        FileData FileData { get; }
        string RelativeDirectoryPath { get; }
        string AbsoluteSourceFilePath { get; }
        Stream FileStream { get; }
#if EXTENDED
        uint GetFileHash(ref byte[] fileHash, out uint fileHashLength);
#endif
    }

    /// <summary>The file system provider of a folder.</summary>
    public class FileSyncProvider : KnowledgeSyncProvider, IDisposable
    {
        private readonly SyncIdFormatGroup _idFormats = new SyncIdFormatGroup();
        private SyncKnowledge _knowledge;

        public FileSyncProvider(Guid replicaId, string rootDirectoryPath)
            : this(replicaId, rootDirectoryPath, new FileSyncScopeFilter(), FileSyncOptions.None) { }

        public FileSyncProvider(Guid replicaId, string rootDirectoryPath, FileSyncScopeFilter scopeFilter, FileSyncOptions fileSyncOptions)
            : this(replicaId, rootDirectoryPath, scopeFilter, fileSyncOptions, rootDirectoryPath, "filesync.metadata", null, null) { }

        public FileSyncProvider(Guid replicaId, string rootDirectoryPath, FileSyncScopeFilter scopeFilter, FileSyncOptions fileSyncOptions,
            string metadataDirectoryPath, string metadataFileName, string tempDirectoryPath, string pathToSaveConflictLoserFiles)
        {
            ReplicaId = replicaId;
            RootDirectoryPath = rootDirectoryPath;
            ScopeFilter = scopeFilter ?? new FileSyncScopeFilter();
            FileSyncOptions = fileSyncOptions;
            MetadataDirectoryPath = metadataDirectoryPath;
            MetadataFileName = metadataFileName;
            TempDirectoryPath = tempDirectoryPath;
            _knowledge = new SyncKnowledge(_idFormats, new SyncId(replicaId), 0);
        }

        public Guid ReplicaId { get; private set; }
        public string RootDirectoryPath { get; private set; }
        public FileSyncScopeFilter ScopeFilter { get; private set; }
        public FileSyncOptions FileSyncOptions { get; private set; }
        public string MetadataDirectoryPath { get; private set; }
        public string MetadataFileName { get; private set; }
        public string TempDirectoryPath { get; private set; }
        public bool PreviewMode { get; set; }

        public event EventHandler<ApplyingChangeEventArgs> ApplyingChange;
        public event EventHandler<AppliedChangeEventArgs> AppliedChange;
        public event EventHandler<SkippedChangeEventArgs> SkippedChange;
        public event EventHandler<SkippedFileDetectEventArgs> SkippedFileDetect;
        public event EventHandler<DetectingChangesEventArgs> DetectingChanges;
        public event EventHandler<DetectedChangesEventArgs> DetectedChanges;
        public event EventHandler<CopyingFileEventArgs> CopyingFile;

        public override SyncIdFormatGroup IdFormats { get { return _idFormats; } }

        /// <summary>Walks the folder and reports what it found.</summary>
        public void DetectChanges()
        {
            var detecting = DetectingChanges;
            if (detecting != null) detecting(this, new DetectingChangesEventArgs(RootDirectoryPath));
            long size = 0; uint files = 0, dirs = 0;
            if (Directory.Exists(RootDirectoryPath))
            {
                foreach (var f in Directory.GetFiles(RootDirectoryPath, "*", SearchOption.AllDirectories)) { files++; size += new FileInfo(f).Length; }
                dirs = (uint)Directory.GetDirectories(RootDirectoryPath, "*", SearchOption.AllDirectories).Length;
            }
            var detected = DetectedChanges;
            if (detected != null) detected(this, new DetectedChangesEventArgs(size, files, dirs));
        }

        public override void BeginSession(SyncProviderPosition position, SyncSessionContext syncSessionContext) { }

        public override void EndSession(SyncSessionContext syncSessionContext) { }

        public override void GetSyncBatchParameters(out uint batchSize, out SyncKnowledge knowledge)
        {
            batchSize = 100;
            knowledge = _knowledge;
        }

        public override ChangeBatch GetChangeBatch(uint batchSize, SyncKnowledge destinationKnowledge, out object changeDataRetriever)
        {
            changeDataRetriever = null;
            var batch = new ChangeBatch(_idFormats, destinationKnowledge, new ForgottenKnowledge());
            batch.SetLastBatch();
            return batch;
        }

        public override FullEnumerationChangeBatch GetFullEnumerationChangeBatch(uint batchSize, SyncId lowerEnumerationBound, SyncKnowledge knowledgeForDataRetrieval, out object changeDataRetriever)
        {
            changeDataRetriever = null;
            var batch = new FullEnumerationChangeBatch(_idFormats, knowledgeForDataRetrieval, new ForgottenKnowledge());
            batch.SetLastBatch();
            return batch;
        }

        public override void ProcessChangeBatch(ConflictResolutionPolicy resolutionPolicy, ChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics) { }

        public override void ProcessFullEnumerationChangeBatch(ConflictResolutionPolicy resolutionPolicy, FullEnumerationChangeBatch sourceChanges, object changeDataRetriever, SyncCallbacks syncCallbacks, SyncSessionStatistics sessionStatistics) { }

        public void Dispose() { }
    }
}
