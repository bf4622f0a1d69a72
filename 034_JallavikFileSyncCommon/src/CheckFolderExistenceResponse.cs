/*
 * Serializable reply stating whether a folder exists remotely and naming a parent folder that does
 * exist.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class CheckFolderExistenceResponse
    {
        [DataMember]
        public bool? FolderExistsRemotely { get; set; }

        [DataMember]
        public string ParentFolderWhichDoesExist { get; set; }
    }
}
