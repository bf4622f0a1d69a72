namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;

    /// <summary>
    /// Class to organize distantly related row informations.
    /// </summary> 
    public class DistantlyRelatedRowInfo
    {
        public List<SyncServerInfo> AllRelatedRows { get; set; }
        /// <summary>
        /// This holds the most frequent token; OrderedRelationshipTokens is sorted by descending
        /// frequency.
        /// </summary>
        public Guid? PrimaryRelationshipToken { get; set; }
        public List<Guid?> OrderedRelationshipTokens { get; set; }
    }
}
