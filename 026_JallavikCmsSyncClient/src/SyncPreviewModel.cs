/*
 * Model types for a sync preview. A ChangeSet splits changes into database rows (DBChange) and
 * files (FileChange), and both derive from the empty Change class. SyncPreviewType and
 * FileChangeType list the preview kinds and the file actions.
 */
using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Sync.Client
{
    public enum SyncPreviewType
    {
        None,
        Database,
        Assets,
        PrivateAssets,
        Templates,
        UploadedImages,
        UploadedFiles,
        WorkArea,
        AssetLibrary
    }

    public class ChangeSet
    {
        /// <summary>
        /// Both lists are null on a new ChangeSet until they are assigned.
        /// </summary>
        public List<DBChange> databaseChanges { get; set; }
        public List<FileChange> fileChanges { get; set; }
    }

    public class Change
    {

    }

    public class DBChange : Change
    {
        public long ID { get; set; }
        public int LanguageID { get; set; }
        public string Title { get; set; }
        public long FolderID { get; set; }
        public string EditorLastName { get; set; }
        public string EditorFirstName { get; set; }
        public DateTime EditDate { get; set; }
        public string Status { get; set; }
    }

    public class FileChange : Change
    {
        public string FileName { get; set; }
        public string FilePath { get; set; }
        public FileChangeType FileChangeType { get; set; }
    }

    /// <summary>
    /// None is the zero value, so a new FileChange reports None until its type is set.
    /// </summary>
    public enum FileChangeType
    {
        None,
        New,
        Rename,
        Overwrite,
        Delete
    }
}
