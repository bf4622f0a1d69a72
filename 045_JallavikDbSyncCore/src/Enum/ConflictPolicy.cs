using System;
using System.Runtime.Serialization;

namespace Jallavik.DbSync.Core.Enum
{
    [Serializable]
    [DataContract]
    public enum ConflictPolicy
    {
        /// <summary>
        /// Values 1 and 2 line up with ConflictAction. Keep them aligned when converting between
        /// the two enums.
        /// </summary>
        [EnumMember]
        ApplicationDefined = 0,
        //
        // Summary:
        //     Specifies that destination row always wins a conflict.
        [EnumMember]
        DestinationWins = 1,
        //
        // Summary:
        //     Specifies that the source (remote) row always wins a conflict.
        [EnumMember]
        SourceWins = 2,

        // The names 033 (Jallavik.DbSync.Framework) gives the same policies.
        AppHandledConflict = ApplicationDefined,
        ClientWins = DestinationWins,
        ServerWins = SourceWins,
        // The names 038 gives the policies (the uploading side is the local one, the destination).
        UploadAlwaysWins = DestinationWins,
        DownloadAlwaysWins = SourceWins,
    }
}
