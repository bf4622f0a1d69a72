using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    // Summary:
    //     Determines whether the synchronization orchestrator synchronizes in just one
    //     direction or both.
    [Serializable]
    [DataContract]
    public enum Direction
    {
        // Summary:
        //     Specifies bi-directional synchronization.
        [EnumMember]
        UploadAndDownload = 0,
        //
        // Summary:
        //     Specifies opposite (to UploadAndDownload) bi-directional synchronization.
        [EnumMember]
        DownloadAndUpload = 1,
        //
        // Summary:
        //     Specifies that the local session will only apply changes to other provider's
        //     data store (what has changed in the local provider's data store will be applied
        //     as changes to the other provider's data store).
        [EnumMember]
        Upload = 2,
        //
        // Summary:
        //     Specifies that the local session will only pull changes (what has changed in
        //     the other provider's data store will be applied to this local provider's
        //     data store.
        [EnumMember]
        Download = 3,
        //
        // Summary:
        //     Nothing is synchronized (a preview still looks at both directions).
        [EnumMember]
        DoNotSync = 4,

        // The names 033 (Jallavik.DbSync.Framework) gives the same directions. Its
        // GetDirectionOrder turns Down, Up and Bi into the orchestrator's UploadAndDownload,
        // DownloadAndUpload and Download, value for value; Pull and Push name the side that
        // receives the changes (the remote one for Pull).
        Down = UploadAndDownload,
        Up = DownloadAndUpload,
        Bi = Download,
        Bidirectional = UploadAndDownload,
        BiDirectional = UploadAndDownload,
        UpLoad = Upload,
        SyncWinsUpload = Upload,
        Pull = Upload,
        DownLoad = Download,
        SyncWinsDownload = Download,
        ReceiveFromRemote = Download,
        Push = Download,
        // The names 038 gives the one-way directions.
        UploadOnly = Upload,
        DownloadOnly = Download,
    }
}

namespace Jallavik.DbSync.Core.Enum
{
    /// <summary>
    /// Explicit values fix the numbering. Reordering members would change stored or transmitted
    /// values. This enum is not marked serializable or as a data contract, unlike the enums around
    /// it.
    /// </summary>
    public enum FilterParam
    {
        Domain = 0,
        Folder = 1,
        Content = 2
    }
}
