namespace Jallavik.FileSync.Common
{
    using System.Collections.Generic;
    using System.Runtime.Serialization;

    /// <summary>
    /// Object to hold information about which remote servers were found to be alive and which ones were stale.
    /// 
    /// It also carries back to the caller the site configuration on the remote servers (at folder level) so that we
    /// can cross reference remote site configurations to make sure they match up to local server's site configuration.
    /// This is to validate that pseudo link is accurate to corresponding remote server.  
    /// 
    /// This affect the site where one site is called "SiteA" on this server and another folder referencing an exact copy of that 
    /// site on another server by the same exact 
    /// </summary>
    [System.Serializable]
    [DataContract]
    public class ValidatedRemoteServerListResponse
    {
        /// <summary>
        /// Both collections start empty, so a caller can read them without a null check when
        /// nothing was validated.
        /// </summary>
        public ValidatedRemoteServerListResponse()
        {
            ServerNames = new List<string>();
            SiteConfigDataLookUpByFolderPath = new Dictionary<string, SiteConfigurationData>();
        }

        /// <summary>
        /// List of matching server names validated from a potential list of remote servers
        /// </summary>
        [DataMember]
        public List<string> ServerNames { get; set; }

        /// <summary>
        /// Maps a folder path to the remote site configuration found for it. The dictionary uses
        /// the default ordinal comparison, so lookups are case-sensitive.
        /// </summary>
        [DataMember]
        public Dictionary<string, SiteConfigurationData> SiteConfigDataLookUpByFolderPath { get; set; }
    }
}
