namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Runtime.Serialization;
    using System.Xml.Linq;

    using Jallavik.Sync.Framework;
    using Jallavik.WindowsServices.Common;

    /// <summary>
    /// Contains information about sync servers
    /// </summary>
    [Serializable]
    [DataContract]
    public class SyncServerInfo : ICloneable, ISyncRelationDetail
    {
        #region Instance Variables

        /// <summary>
        /// Indictates whether the site has complete server-pair data
        /// </summary>
        [DataMember]
        public bool Migrated
        {
            get
            {
                return this._migrated;
            }
            set
            {
                // Never change a row from migrated=true to migrated=false.
                if (this._migrated && !value)
                {
                    return;
                }
                this._migrated = value;
            }
        }

        #endregion

        #region read///write properties

        [DataMember]
        public bool IsSyncRunning { get; set; }

        [DataMember]
        public string ServerId { get; set; }

        [DataMember]
        public string ServerUrl { get; set; }

        [DataMember]
        public string RemoteServerUrl { get; set; }

        [DataMember]
        public int ServerNumber { get; set; }

        [DataMember]
        public int MaxId { get; set; }

        [DataMember]
        public bool IsMultisiteStaged { get; set; }

        [DataMember]
        public string ConnectionInfo { get; set; }

        [DataMember]
        public string SitePath { get; set; }

        [DataMember]
        public bool AmIUpdated { get; set; }

        [DataMember]
        public string SiteAddress { get; set; }

        [DataMember]
        public string RemoteServerName { get; set; }

        [DataMember]
        public string RemoteConnectionInfo { get; set; }

        [DataMember]
        public string RemoteSiteAddress { get; set; }

        [DataMember]
        public System.Guid? RelationshipToken { get; set; }

        [DataMember]
        public byte[] EncryptedSymmetricKey { get; set; }

        [DataMember]
        public byte[] EncryptedSymmetricIV { get; set; }

        #endregion

        #region CTOR

        /// <summary>
        /// Explicitly adding empty ctor.
        /// </summary>
        public SyncServerInfo() { }

        #endregion

        #region Methods

        #region Public

        /// <summary>
        /// Determines if there is missing relationship list data in this instance.
        /// </summary>
        /// <returns>True if the instance has no ServerNumber (-1) and an empty ServerId (GUID).</returns>
        public bool InformationIsMissing()
        {
            // Both values must be the placeholders for this to be true. A row with only one of
            // them set is not treated as missing.
            return (this.ServerNumber == -1 && this.ServerId == System.Guid.Empty.ToString());
        }

        /// <summary>
        /// Examines the data in this instance of SyncServerInfo, and takes relationship data (i.e., ServerNumber and SiteGUID) from the
        /// input SyncServerInfo. NOTE: The input should NEVER be to itself, unpredictable results would be produced.
        /// </summary>
        /// <param name="info">(SelfServerInfo)SyncServerInfo object providing the relationship data for this instance to use.</param>
        public void SetMissingInfo(SyncServerInfo info)
        {
            // Only the identifiers are copied. Every other field of this instance is kept.
            this.ServerNumber = info.ServerNumber;
            this.ServerId = info.ServerId;
        }

        /// <summary>
        /// Using the content of this instance, returns the Relationship List row with which to update its values.
        /// </summary>
        /// <param name="infoList">(SelfServerInfo) The relationship list packaged as our SyncServerInfoList object.</param>
        /// <returns>A SyncServerInfo data contract representing the list member with our relationship data.(Think "SyncServerInfo.GetRowToUpdate(list..)".)</returns>
        public SyncServerInfo GetRowForMissingInfoUpdate(SyncServerInfoList infoList)
        {
            SyncServerInfo retValue;
            // The row is matched on connection strings, remote name and address, site path and the
            // staged flag. ServerNumber and ServerId are left out because they are the values
            // being filled in. If no row matches, the result is null. If several match, the first
            // in list order wins.
            retValue = (from p in infoList
                        where
                        ConfigStringComparer.AreEqual(p.ConnectionInfo, this.ConnectionInfo)
                        && p.IsMultisiteStaged == this.IsMultisiteStaged
                        && ConfigStringComparer.AreEqual(p.RemoteConnectionInfo, this.RemoteConnectionInfo)
                        && ConfigStringComparer.AreEqual(p.RemoteServerName, this.RemoteServerName)
                        && ConfigStringComparer.AreEqual(p.RemoteSiteAddress, this.RemoteSiteAddress)
                        && ConfigStringComparer.AreEqual(p.SitePath, this.SitePath)
                        select p).FirstOrDefault();

            return retValue;
        }

        /// <summary>
        /// when you use SyncServerInfoList.Inference(), it gives the local server's row. If you want remote server's row,
        /// just use this method on the found local row
        /// </summary>
        /// <param name="info">The "local" row</param>
        /// <returns>Info which represents the "remote" row</returns>
        public static SyncServerInfo CreateInstanceForRemoteServer(SyncServerInfo info)
        {
            // This mirrors the row. Each local/remote pair trades places: ConnectionInfo with
            // RemoteConnectionInfo, ServerUrl with RemoteServerUrl, SiteAddress with
            // RemoteServerName, and SitePath with RemoteSiteAddress. ServerNumber and ServerId are
            // set to the values InformationIsMissing tests for, so the partner's identifiers can
            // be filled in later with SetMissingInfo. The key and IV arrays are shared with the
            // source, not copied.
            return new SyncServerInfo
            {
                AmIUpdated = info.AmIUpdated,
                ConnectionInfo = info.RemoteConnectionInfo,
                IsMultisiteStaged = info.IsMultisiteStaged,
                IsSyncRunning = info.IsSyncRunning,
                MaxId = info.MaxId,
                Migrated = info.Migrated,
                RemoteConnectionInfo = info.ConnectionInfo,
                RemoteServerName = info.SiteAddress,
                RemoteServerUrl = info.ServerUrl,
                RemoteSiteAddress = info.SitePath,
                ServerUrl = info.RemoteServerUrl,
                SiteAddress = info.RemoteServerName,
                SitePath = info.RemoteSiteAddress,
                EncryptedSymmetricIV = info.EncryptedSymmetricIV,
                EncryptedSymmetricKey = info.EncryptedSymmetricKey,
                ServerNumber = -1,
                ServerId = System.Guid.Empty.ToString()
            };
        }

        /// <summary>
        /// Encrypt all sensitive data in SyncServerInfo object.
        /// This does not check to see if already encrypted, therefore one should never call this more than once on an instance.
        /// </summary>
        /// <param name="callingServerName">
        /// The source server name; that is; the site in which this method was called from.
        /// </param>
        public void Encrypt(string callingServerName)
        {
            // When secure communication is off, nothing is encrypted, and connection strings
            // travel as plain text. Decrypt checks the same setting, so both sides must agree on
            // it.
            if (!CommonConfig.SecureEWSCommunications())
            {
                DebugWriter.WriteLine(
                    "warning", 
                    "EWS Communications are not configured to be secured with SSL Certificate Encryption.", 
                    5, 
                    438);
                return;
            }

            // An empty caller name leaves the instance unchanged, with no warning.
            if (string.IsNullOrEmpty(callingServerName))
            {
                return;
            }

            // One EncryptionDetail is reused for both strings, so the key and IV copied back below
            // are whatever the last Encrypt call left on it. If both strings are empty, the
            // existing key and IV are kept.
            EncryptionDetail crypto = new EncryptionDetail();
            if (!string.IsNullOrEmpty(this.ConnectionInfo))
            {
                crypto.DecryptedString = this.ConnectionInfo;
                this.ConnectionInfo = CryptoManager.Encrypt(callingServerName, crypto).EncryptedString;
            }
            if (!string.IsNullOrEmpty(this.RemoteConnectionInfo))
            {
                crypto.DecryptedString = this.RemoteConnectionInfo;
                this.RemoteConnectionInfo = CryptoManager.Encrypt(callingServerName, crypto).EncryptedString;
            }
            // Only a non-empty key or IV replaces the stored one, so existing values survive when
            // nothing was encrypted.
            if (Safe.List(crypto.EncryptedSymmetricKey))
            {
                this.EncryptedSymmetricKey = crypto.EncryptedSymmetricKey;
            }
            if (Safe.List(crypto.EncryptedSymmetricIV))
            {
                this.EncryptedSymmetricIV = crypto.EncryptedSymmetricIV;
            }
        }

        /// <summary>
        /// Decrypts all sensitive data in this SyncServerInfo object.
        /// This does not check to see if information is already encrypted, so one should never call this more than once on an instance.
        /// </summary>
        /// <param name="targetServerName">
        /// The target server name; that is, the SiteAddress/ServerName that owns the private key to use.
        /// </param>
        public void Decrypt(string targetServerName)
        {
            if (!CommonConfig.SecureEWSCommunications())
            {
                DebugWriter.WriteLine(
                    "warning", 
                    "EWS Communications are not configured to be secured with SSL Certificate Encryption.", 
                    5, 
                    473);
                return;
            }

            // Use instance variable data to translate to encrypted data
            if (string.IsNullOrEmpty(targetServerName))
            {
                return;
            }
            // Without both the key and the IV the strings cannot be decrypted, so they are left as
            // they are, possibly still encrypted.
            if (!Safe.List(this.EncryptedSymmetricKey) || !Safe.List(this.EncryptedSymmetricIV))
            {
                return;
            }
            // Both strings are decrypted with the same stored key and IV that Encrypt wrote back.
            var secureInfo = new EncryptionDetail();
            secureInfo.EncryptedSymmetricKey = this.EncryptedSymmetricKey;
            secureInfo.EncryptedSymmetricIV = this.EncryptedSymmetricIV;

            // Find the private key certificate
            if (!string.IsNullOrEmpty(this.ConnectionInfo))
            {
                secureInfo.EncryptedString = this.ConnectionInfo;
                this.ConnectionInfo = CryptoManager.Decrypt(secureInfo, targetServerName).DecryptedString;
            }
            if (!string.IsNullOrEmpty(this.RemoteConnectionInfo))
            {
                secureInfo.EncryptedString = this.RemoteConnectionInfo;
                this.RemoteConnectionInfo = CryptoManager.Decrypt(secureInfo, targetServerName).DecryptedString;
            }
        }

        /// <summary>
        /// Determines if the given list contains this instance.
        /// </summary>
        /// <param name="listToSearch">The list to search</param>
        /// <param name="databaseDetail">Database details to check for</param>
        /// <returns>Returns true if the instance is found in the list, false otherwise.</returns>
        public static bool ContainsSameDBRelationshipItem(List<SyncServerInfo> listToSearch, ISyncRelationDetail databaseDetail)
        {
            // Rows are matched by their pair of connection strings alone, compared with
            // ConfigStringComparer.
            return listToSearch.Exists(
                p => ConfigStringComparer.AreEqual(p.ConnectionInfo, databaseDetail.ConnectionInfo)
                    && ConfigStringComparer.AreEqual(p.RemoteConnectionInfo, databaseDetail.RemoteConnectionInfo));
        }

        #endregion

        #region Public Static

        /// <summary>
        /// Factory method
        /// </summary>
        /// <param name="remoteServerInfo">SyncServerInfo object containing remote server data row as obtained from the remote server</param>
        /// <param name="syncParams">BasicSyncProfile object containing usefull synchronization parameters</param>
        /// <param name="isMultisiteStaged">bool to set on returned object</param>
        /// <param name="isSyncRunning">bool to set on returned object</param>
        /// <returns>An SyncServerInfo object, persumably to be put on the remote server's data relationship list</returns>
        public static SyncServerInfo CreateInstanceForRemoteServer(SyncServerInfo remoteServerInfo, BasicSyncProfile syncParams, bool isMultisiteStaged = false, bool isSyncRunning = false)
        {
            var result = new SyncServerInfo();

            result.IsMultisiteStaged = isMultisiteStaged;
            result.MaxId = remoteServerInfo.MaxId;
            result.IsSyncRunning = isSyncRunning;
            result.ServerId = remoteServerInfo.ServerId;
            result.ServerNumber = remoteServerInfo.ServerNumber;

            // This must run before the connection and path fields are set below. It fills in the
            // URL and host-name fields and then normalizes RemoteServerUrl.
            SetPropertiesForRemoteServer(syncParams, result, remoteServerInfo); // remoteServerInfo only for siteaddress...

            // Local and remote values are stored the other way round from
            // CreateInstanceForLocalServer, because this row describes the partner's view.
            result.ConnectionInfo = syncParams.RemoteSiteConnString;
            result.SitePath = syncParams.RemoteSitePath;
            result.AmIUpdated = true;
            result.RemoteConnectionInfo = syncParams.LocalSiteConnString;
            result.RemoteSiteAddress = syncParams.SitePath;
            return result;
        }

        /// <summary>
        /// This will set the general properties needed for Server-Pair entries that will be
        /// inserted on remote site.
        /// </summary>
        /// <param name="syncParams">BasicSyncProfile object containing useful synchronization information.</param>
        /// <param name="info">The object to set the properties on.</param>
        /// <param name="remoteServerInfo">SyncServerInfo object containing remote server data row as obtained from the remote server</param>
        public static void SetPropertiesForRemoteServer(BasicSyncProfile syncParams, SyncServerInfo info, SyncServerInfo remoteServerInfo)
        {
            info.ServerUrl = syncParams.RemoteUrl;
            info.SiteAddress = remoteServerInfo.SiteAddress;

            // Check for localhost -- if on the localhost, we must use the syncParams.SiteUrl. Do not allow setting to localhost
            // for otherwise affected sites.
            if (EnvironmentHelper.IsLocalServerCall(syncParams.SiteUrl))
            {
                info.RemoteServerUrl = syncParams.SiteUrl;
            }
            else
            {
                info.RemoteServerUrl = syncParams.RemoteUrl;
            }

            // The partner records our host name as its RemoteServerName.
            info.RemoteServerName = ServiceConfiguration.GetHostName();

            // RemoteServerName uses the host column of the relationship list to enable certificates to work when accessing 
            // over the internet.

            // Perform data "cleansing"
            EnsureValidityOfRemoteServerUrl(info);
        }

        /// <summary>
        /// Sets the relation ship token
        /// </summary>
        /// <param name="relationshipToken">
        /// The relationship token.
        /// </param>
        public void SetRelationshipToken(System.Guid? relationshipToken)
        {
            this.RelationshipToken = relationshipToken;
        }

        /// <summary>
        /// Handles interactions when both hostnames are strings instead of ip addresses 
        /// and are for the same site. Case 17305.
        /// </summary>
        /// <param name="info">The object to set the properties on</param>
        public static void EnsureValidityOfRemoteServerUrl(SyncServerInfo info)
        {
            if (info == null)
            {
                return;
            }

            // All three values must be present. Replace throws on an empty old value, and IndexOf
            // throws on null. The IndexOf check is ordinal and case-sensitive, so a URL that
            // differs from the name only in case still gets the Replace.
            if (!string.IsNullOrEmpty(info.RemoteServerUrl) &&
                !string.IsNullOrEmpty(info.RemoteServerName) &&
                !string.IsNullOrEmpty(info.SiteAddress) &&
                info.RemoteServerUrl.IndexOf(info.RemoteServerName) == -1)
            {
                info.RemoteServerUrl = info.RemoteServerUrl.Replace(info.SiteAddress, info.RemoteServerName);
            }
        }

        /// <summary>
        /// This will set the general properties needed for Server-Pair entries that will be
        /// inserted on local site.
        /// </summary>
        /// <param name="syncParams">BasicSyncProfile object containing useful synchronization information.</param>
        /// <param name="info">The object to set the properties on.</param>
        /// <param name="remoteServerInfo">SyncServerInfo object containing remote server data row as obtained from the remote server</param>
        public static void SetPropertiesForLocalServer(BasicSyncProfile syncParams, SyncServerInfo info, SyncServerInfo remoteServerInfo)
        {
            info.ServerUrl = syncParams.SiteUrl;
            info.SiteAddress = ServiceConfiguration.GetHostName();
            
            // Check for localhost -- if on the localhost, we must use the syncParams.SiteUrl. Do not allow setting to localhost
            // for otherwise affected sites.
            if (EnvironmentHelper.IsLocalServerCall(syncParams.SiteUrl))
            {
                info.RemoteServerUrl = syncParams.RemoteUrl;
            }
            else
            {
                info.RemoteServerUrl = syncParams.SiteUrl;
            }

            info.RemoteServerName = syncParams.RemoteServerName;

            // Perform data "cleansing"
            EnsureValidityOfRemoteServerUrl(info);
        }

        /// <summary>
        /// Factory method
        /// </summary>
        /// <param name="remoteServerInfo">SyncServerInfo object containing remote server data row as obtained from the remote server</param>
        /// <param name="syncParams">BasicSyncProfile object containing usefull synchronization parameters</param>
        /// <param name="isMultisiteStaged">bool to set on returned object</param>
        /// <param name="isSyncRunning">bool to set on returned object</param>
        /// <returns>An SyncServerInfo object, persumably to be put on the local server's data relationship list</returns>
        public static SyncServerInfo CreateInstanceForLocalServer(SyncServerInfo remoteServerInfo, BasicSyncProfile syncParams, bool isMultisiteStaged = false, bool isSyncRunning = false)
        {
            var result = new SyncServerInfo();

            result.IsMultisiteStaged = isMultisiteStaged;
            result.MaxId = remoteServerInfo.MaxId;
            result.IsSyncRunning = isSyncRunning;
            result.ServerId = remoteServerInfo.ServerId;
            result.ServerNumber = remoteServerInfo.ServerNumber;

            SetPropertiesForLocalServer(syncParams, result, remoteServerInfo);  // remoteServerInfo only for siteaddress!

            // This is the mirror of CreateInstanceForRemoteServer. ServerNumber, ServerId and
            // MaxId come from the partner's row.
            result.ConnectionInfo = syncParams.LocalSiteConnString;
            result.SitePath = syncParams.SitePath;
            result.AmIUpdated = true;
            result.RemoteConnectionInfo = syncParams.RemoteSiteConnString;
            result.RemoteSiteAddress = syncParams.RemoteSitePath;
            return result;
        }

        /// <summary>
        /// Factory method for creating an instance of this class from a provided XML element.
        /// </summary>
        /// <param name="element">XML element containing the sync server information</param>
        /// <returns>A fully populated instance of this class</returns>
        public static SyncServerInfo CreateInstance(XElement element)
        {
            // ServerId, ServerUrl, ConnectionInfo, SitePath and SiteAddress, and the attributes
            // read with Parse, are required. If one is absent, a NullReferenceException is thrown,
            // and a malformed bool or int throws a FormatException. The Remote* elements are
            // optional and default to an empty string.
            var info = new SyncServerInfo()
                {
                    IsSyncRunning = bool.Parse(element.Attribute("IsSyncRunning").Value),
                    ServerId = element.Element("ServerId").Value,
                    ServerUrl = element.Element("ServerUrl").Value,
                    RemoteServerUrl = XElementParser.GetStringElementValue(element, "RemoteServerUrl"),
                    Migrated = XElementParser.GetBoolAttributeValue(element, "Migrated"),
                    ServerNumber = int.Parse(element.Attribute("ServerNumber").Value),
                    MaxId = int.Parse(element.Attribute("MaxId").Value),
                    IsMultisiteStaged = bool.Parse(element.Attribute("IsMultisiteStaged").Value),
                    ConnectionInfo = element.Element("ConnectionInfo").Value,
                    SitePath = element.Element("SitePath").Value,
                    AmIUpdated = bool.Parse(element.Attribute("AmIUpdated").Value),
                    SiteAddress = element.Element("SiteAddress").Value,
                    RemoteServerName = XElementParser.GetStringElementValue(element, "RemoteServerName"),
                    RelationshipToken = XElementParser.GetGuidElementValue(element, "RelationshipToken"),
                    RemoteSiteAddress = element.Element("RemoteSiteAddress") != null ? element.Element("RemoteSiteAddress").Value != null ? element.Element("RemoteSiteAddress").Value : "" : "",
                    RemoteConnectionInfo = element.Element("RemoteConnectionInfo") != null ? element.Element("RemoteConnectionInfo").Value != null ? element.Element("RemoteConnectionInfo").Value : "" : ""
                };

            return info;
        }

        /// <summary>
        /// Merges data from the parameter object into this instance.
        /// </summary>
        /// <param name="fromObject">Object to merge from</param>
        public void Merge(SyncServerInfo fromObject)
        {
            // The third argument is passed as false. Migrated still cannot go from true to false
            // because its setter ignores that change.
            ObjectMerger.MergeState<SyncServerInfo>(fromObject, this, false);
        }
        #endregion

        #region Overrides
        public override bool Equals(object compared)
        {
            // Dumb check if compared is NOT our object type
            if (compared == null || (!compared.GetType().Equals(typeof(SyncServerInfo))))
            {
                return base.Equals(compared);
            }

            // Real object compare
            return ObjectComparer<SyncServerInfo>.SimpleObjectCompare(compared as SyncServerInfo, this);
        }

        /// <summary>
        /// Creates a shallow copy of this instance.
        /// </summary>
        /// <returns>
        /// The <see cref="object"/>.
        /// </returns>
        public object Clone()
        {
            // Arrays such as EncryptedSymmetricKey are shared between the clone and the source.
            return this.MemberwiseClone();
        }

        /// <summary>
        /// The hash is by reference while Equals compares values. Two equal instances can therefore
        /// hash differently, which affects their use as dictionary keys or in sets.
        /// </summary>
        public override int GetHashCode()
        {
            return base.GetHashCode();
        }

        #endregion

        #endregion

        private bool _migrated;
    }
}
