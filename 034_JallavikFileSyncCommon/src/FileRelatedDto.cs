/*
 * Carries the inputs a folder sync notification strategy needs. The base class holds the local and
 * remote folder paths, the folder being synced and the profile, and each subclass adds a scope
 * filter. The classic variant takes its filter from Microsoft.Synchronization.Files, and the
 * hash-mode variant takes it from the Extended namespace.
 */
using System;
using System.Runtime.Serialization;
using Microsoft.Synchronization.Files;
using Microsoft.Synchronization.Files.Extended;

namespace Jallavik.FileSync.Common
{
    [Serializable]
    [DataContract]
    public class BaseFolderSyncNotificationStrategyParam
    {
        [DataMember]
        public string LocalFolderPath { get; set; }
        
        [DataMember]
        public string RemoteFolderPath { get; set; }
        
        [DataMember]
        public FolderToSync FolderToSync { get;set; }
        
        [DataMember]
        public ISyncProfileActions Profile { get; set; }                    
    }
    
    [Serializable]
    [DataContract]
    public class ClassicFolderSyncNotificationStrategyParam : BaseFolderSyncNotificationStrategyParam
    {
        /// <summary>
        /// Both imported namespaces define a FileSyncScopeFilter type, so the unqualified name
        /// would be ambiguous. Each subclass therefore names its own filter type in full.
        /// </summary>
        [DataMember]
        public Microsoft.Synchronization.Files.FileSyncScopeFilter Filter { get; set; }
    }   
    
    [Serializable]
    [DataContract]
    public class HashModeFolderSyncNotificationStrategyParam : BaseFolderSyncNotificationStrategyParam
    {
        [DataMember]
        public Microsoft.Synchronization.Files.Extended.FileSyncScopeFilter Filter { get; set; }
    }
}
