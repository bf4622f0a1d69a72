using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Entities
{
    /// <summary>
    /// What a server sends its peer after a file sync so that the peer can remove the junk copies
    /// (name.1.ext and the like) of the included files in its receiving folder.
    /// </summary>
    [Serializable]
    public class FilteredFileSyncDetails
    {
        public List<string> ExcludedFileNames { get; set; }

        public List<string> ExcludedSubFolders { get; set; }

        public List<string> IncludedFileNames { get; set; }

        public ConflictResolution ConflictResolutionPolicy { get; set; }

        public string ReceivingFolderPath { get; set; }

        public string SendingServerName { get; set; }

        public string ReceivingServerName { get; set; }

        /// <summary>File name to hash, of the sending side's included files.</summary>
        public Dictionary<string, string> SenderFilesHashCodeLookUp { get; set; }

        /// <summary>File name to hash, of the receiving side's included files.</summary>
        public Dictionary<string, string> ReceiverFilesHashCodeLookUp { get; set; }
    }
}
