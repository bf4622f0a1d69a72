using System;
using System.IO;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    /// <summary>The kind of sync a request runs (the running-sync identifiers and cleanup tell them apart).</summary>
    [DataContract]
    public enum ESyncType
    {
        [EnumMember] UnSpecified = 0,
        [EnumMember] SyncAll,
        [EnumMember] SyncProfile,
        [EnumMember] SyncPackage,
        [EnumMember] SyncTemplateFile,
        [EnumMember] ESync,
        [EnumMember] CoreSync,
        [EnumMember] CoreDataSync,
        [EnumMember] FolderBased,
        [EnumMember] FolderSync,
        [EnumMember] MultiSite,
        [EnumMember] MultiSiteSync,
        [EnumMember] Content,
        [EnumMember] ContentSync,
        [EnumMember] PackageSync,
        [EnumMember] ProfileSync,
        [EnumMember] TemplateSync
    }

    /// <summary>What the user meant a sync to do, where it differs from the profile's own settings.</summary>
    [DataContract]
    public enum ESyncIntent
    {
        [EnumMember] Unspecified = 0,
        [EnumMember] SourceWins
    }

    /// <summary>Which file sync provider events are written to the log ("logFileSyncEvents" setting).</summary>
    public class ProviderLoggingEvents
    {
        public bool Applying { get; set; }
        public bool Applied { get; set; }
        public bool Detecting { get; set; }
        public bool Detected { get; set; }
        public bool Skipped { get; set; }
    }

    /// <summary>The stream of a file to send, or why there is none (a temp file, a folder).</summary>
    public class FileStreamInfo
    {
        public Stream Stream { get; set; }
        public bool IsTempFile { get; set; }
        public bool IsFolder { get; set; }
    }
}
