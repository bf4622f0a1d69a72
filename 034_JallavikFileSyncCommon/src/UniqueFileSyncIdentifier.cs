/*
 * Identifies a file transfer by local and remote file paths and server names. ServerNamesMatch
 * checks the server names against a load balancing profile and IsEqualTo compares two identifiers;
 * both compare case-insensitively and accept the names in either order, so a transfer from X to Y
 * matches one from Y to X.
 */
using System;
using System.Runtime.Serialization;

namespace Jallavik.FileSync.Common
{
    [DataContract]
    [Serializable]
    public class UniqueFileSyncIdentifier
    {
        public UniqueFileSyncIdentifier()
        {
        }

        public UniqueFileSyncIdentifier(string localFilePath, string remoteFilePath, string localServerName, string remoteServerName)
        {
            this.LocalServerName = localServerName;
            this.RemoteServerName = remoteServerName;
            this.LocalFilePath = localFilePath;
            this.RemoteFilePath = remoteFilePath;
        }

        /// <summary>
        /// Method to determine if the server names match the redundant server names.
        /// Can be used to help see if the sent file matches the FileSyncRequest.
        /// </summary>
        public bool ServerNamesMatch(ILoadBalancingProfile profile)
        {
            if (profile == null)
            {
                return false;
            }

            // The profile's sending server must equal the local or the remote name; e.g. local S1,
            // remote S2 passes with sending S2 and receiving S1.
            if (string.Compare(this.LocalServerName, profile.GetSendingServerName(), true) != 0 &&
                string.Compare(this.RemoteServerName, profile.GetSendingServerName(), true) != 0)
            {
                return false;
            }

            // The receiving server is checked separately from the sending one, so sending and
            // receiving both S1 also pass against local S1, remote S2.
            if (string.Compare(this.RemoteServerName, profile.GetReceivingServerName(), true) != 0 &&
                string.Compare(this.LocalServerName, profile.GetReceivingServerName(), true) != 0)
            {
                return false;
            }

            return true;
        }

        public bool IsEqualTo(UniqueFileSyncIdentifier identifier)
        {
            if (identifier == null)
            {
                return false;
            }
                        
            // Each of the four fields is checked on its own against either member of this
            // identifier's matching pair, paths first and then server names, and the first miss
            // returns false; e.g. local a.txt, remote b.txt matches local b.txt, remote a.txt.
            if (string.Compare(this.LocalFilePath, identifier.LocalFilePath, true) != 0 && 
                string.Compare(this.RemoteFilePath, identifier.LocalFilePath, true) != 0)
            {
                return false;
            }

            if (string.Compare(this.RemoteFilePath, identifier.RemoteFilePath, true) != 0 && 
                string.Compare(this.LocalFilePath, identifier.RemoteFilePath, true) != 0)
            {
                return false;
            }

            if (string.Compare(this.LocalServerName, identifier.LocalServerName, true) != 0 && 
                string.Compare(this.RemoteServerName, identifier.LocalServerName, true) != 0)
            {
                return false;
            }

            if (string.Compare(this.RemoteServerName, identifier.RemoteServerName, true) != 0 && 
                string.Compare(this.LocalServerName, identifier.RemoteServerName, true) != 0)
            {
                return false;
            }

            return true;
        }

        #region Serialized members

        [DataMember]
        public string LocalServerName { get; set; }

        [DataMember]
        public string RemoteServerName { get; set; }

        [DataMember]
        public string LocalFilePath { get; set; }

        [DataMember]
        public string RemoteFilePath { get; set; }

        #endregion
    }
}
