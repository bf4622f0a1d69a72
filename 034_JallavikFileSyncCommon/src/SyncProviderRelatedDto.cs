/*
 * Holds the data carriers that sync providers exchange. SyncPreviewState gathers pending file
 * changes, as string maps, and database changes, as DataSets, for the local and the remote side.
 * SiteConfigurationData describes one site: its connection string, content paths, load-balancing
 * flags, cloud storage settings and symmetric key material. Its CopyTo overloads copy these values
 * into another configuration, or into a profile's local or remote fields when the connection
 * strings point at the same database. Encrypt and Decrypt rewrite the secret fields in place, and
 * the key and IV that Encrypt stores are what Decrypt later needs.
 */
namespace Jallavik.FileSync.Common
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Data;
    using System.Runtime.Serialization;

    [Serializable]
    [DataContract]
    public class SyncPreviewState
    {
        /// <summary>
        /// All four collections start empty, so callers can add entries without a null check.
        /// </summary>
        public SyncPreviewState()
            : base()
        {
            this.LocalProviderFileChanges   = new Dictionary<string, string>();
            this.RemoteProviderFileChanges  = new Dictionary<string, string>();
            this.LocalProviderDBChanges     = new List<DataSet>();
            this.RemoteProviderDBChanges    = new List<DataSet>();
        }

        [DataMember]
        public Dictionary<string, string> LocalProviderFileChanges { get; set; }

        [DataMember]
        public Dictionary<string, string> RemoteProviderFileChanges { get; set; }

        /// <summary>
        /// Each DataSet is one batch of database changes, kept apart per provider side.
        /// </summary>
        [DataMember]
        public List<DataSet> LocalProviderDBChanges { get; set; }

        [DataMember]
        public List<DataSet> RemoteProviderDBChanges { get; set; }

        /// <summary>
        /// Empties each collection in place instead of replacing it. The null checks matter because
        /// the setters accept null, and a deserialized instance skips the constructor.
        /// </summary>
        public void Clear()
        {
            if (this.LocalProviderFileChanges != null)
            {
                this.LocalProviderFileChanges.Clear();
            }

            if (this.RemoteProviderFileChanges != null)
            {
                this.RemoteProviderFileChanges.Clear();
            }

            if (this.LocalProviderDBChanges != null)
            {
                this.LocalProviderDBChanges.Clear();
            }

            if (this.RemoteProviderDBChanges != null)
            {
                this.RemoteProviderDBChanges.Clear();
            }
        }
    }

    /// <summary>
    /// One site's configuration as seen by a sync endpoint. ConnectionInfo, CloudAccountId and
    /// CloudAccountKey are the fields that Encrypt and Decrypt transform.
    /// </summary>
    [Serializable]
    [DataContract]
    public class SiteConfigurationData
    {
        [DataMember]
        public string ConnectionInfo { get; set; }
        [DataMember]
        public string AssetsPath { get; set; }
        [DataMember]
        public string WorkareaPath { get; set; }
        [DataMember]
        public string SitePath { get; set; }
        [DataMember]
        public string UploadedFilesPath { get; set; }
        [DataMember]
        public string UploadedImagesPath { get; set; }
        [DataMember]
        public string SiteName { get; set; }
        [DataMember]
        public string PrivateAssetsPath { get; set; }
        [DataMember]
        public string AssetLibraryPath { get; set; }
        [DataMember]
        public string PrivateCatalog { get; set; }
        [DataMember]
        public string PublishCatalog { get; set; }
        [DataMember]
        public string RemoteAddress { get; set; }
        [DataMember]
        public bool IsSiteLoadBalanced { get; set; }
        [DataMember]
        public bool IsESyncLoadBalancingEnabled { get; set; }
        [DataMember]
        public string WebSitePath { get; set; }
        [DataMember]
        public string Version { get; set; }
        [DataMember]
        public string VersionInstallBuild { get; set; }
        [DataMember]
        public string ApplicationName { get; set; }
        [DataMember]
        public string UniqueId { get; set; }
        [DataMember]
        public string CloudContainer { get; set; }
        [DataMember]
        public string CloudStorageType { get; set; }
        [DataMember]
        public string CloudAccountId { get; set; }
        [DataMember]
        public string CloudAccountKey { get; set; }
        /// <summary>
        /// Set by Encrypt from the encryption detail and read back by Decrypt. Decrypt returns
        /// early unless both this and EncryptedSymmetricIV pass Safe.List.
        /// </summary>
        [DataMember]
        public byte[] EncryptedSymmetricKey { get; set; }
        [DataMember]
        public byte[] EncryptedSymmetricIV { get; set; }

        #region Public Methods
        /// <summary>
        /// Copies core properties from this instance to the given instance object.
        /// </summary>
        public void CopyTo(SiteConfigurationData newSiteConfigData)
        {
            // The catch only rethrows, so any exception, such as one from a null target, reaches
            // the caller with its stack intact.
            try
            {
                // Every property except ApplicationName is assigned. The two byte arrays are
                // assigned by reference, so both instances share the same key and IV arrays.
                newSiteConfigData.AssetLibraryPath = this.AssetLibraryPath;
                newSiteConfigData.AssetsPath = this.AssetsPath;
                newSiteConfigData.ConnectionInfo = this.ConnectionInfo;
                newSiteConfigData.IsSiteLoadBalanced = this.IsSiteLoadBalanced;
                newSiteConfigData.IsESyncLoadBalancingEnabled = this.IsESyncLoadBalancingEnabled;
                newSiteConfigData.PrivateAssetsPath = this.PrivateAssetsPath;
                newSiteConfigData.PrivateCatalog = this.PrivateCatalog;
                newSiteConfigData.PublishCatalog = this.PublishCatalog;
                newSiteConfigData.RemoteAddress = this.RemoteAddress;
                newSiteConfigData.SiteName = this.SiteName;
                newSiteConfigData.SitePath = this.SitePath;
                newSiteConfigData.UploadedFilesPath = this.UploadedFilesPath;
                newSiteConfigData.UploadedImagesPath = this.UploadedImagesPath;
                newSiteConfigData.WorkareaPath = this.WorkareaPath;
                newSiteConfigData.Version = this.Version;
                newSiteConfigData.VersionInstallBuild = this.VersionInstallBuild;
                newSiteConfigData.WebSitePath = this.WebSitePath;
                newSiteConfigData.UniqueId = this.UniqueId;
                newSiteConfigData.CloudContainer = this.CloudContainer;
                newSiteConfigData.CloudStorageType = this.CloudStorageType;
                newSiteConfigData.CloudAccountId = this.CloudAccountId;
                newSiteConfigData.CloudAccountKey = this.CloudAccountKey;
                newSiteConfigData.EncryptedSymmetricIV = this.EncryptedSymmetricIV;
                newSiteConfigData.EncryptedSymmetricKey = this.EncryptedSymmetricKey;
                
            }
            catch
            {
                throw;
            }
        }

        /// <summary>
        /// Copies profile related properties from this instance to the passed in SyncProfile instance.
        /// </summary>
        public void CopyTo(BasicSyncProfile profile, bool local = true)
        {
            //This method is used to retrieve local/remote site configuration.
            try
            {
                // The flag picks which connection string of the profile is compared,
                // LocalSiteConnString or RemoteSiteConnString, and which set of profile fields
                // receives the values.
                if (local)
                {
                    // SqlConnectionStringBuilder yields empty strings for keys that are absent. If
                    // neither string names an Initial Catalog, the catalog test passes on "" ==
                    // "", and only the data source decides.
                    System.Data.SqlClient.SqlConnectionStringBuilder profileConnectionString = new System.Data.SqlClient.SqlConnectionStringBuilder(this.ConnectionInfo);
                    System.Data.SqlClient.SqlConnectionStringBuilder profileLocalConnectionString = new System.Data.SqlClient.SqlConnectionStringBuilder(profile.LocalSiteConnString);

                    // Names are compared without regard to case, using either the catalog name or
                    // the attached file name, and the data source must also match. Empty
                    // AttachDBFilename values never count as a match.
                    if ((profileConnectionString.InitialCatalog.ToLower() == profileLocalConnectionString.InitialCatalog.ToLower() ||
                         (!string.IsNullOrEmpty(profileConnectionString.AttachDBFilename) && profileConnectionString.AttachDBFilename.ToLower() == profileLocalConnectionString.AttachDBFilename.ToLower()))
                        && profileConnectionString.DataSource.ToLower() == profileLocalConnectionString.DataSource.ToLower())
                    {
                        // Example: "Data Source=SQL1;Initial Catalog=Cms" matches "data
                        // source=sql1;initial catalog=CMS". On any mismatch nothing is copied and
                        // no error is raised, so the profile keeps its earlier values.
                        profile.AssetLibraryPath = this.AssetLibraryPath;
                        profile.AssetsPath = this.AssetsPath;
                        profile.PrivateAssetsPath = this.PrivateAssetsPath;
                        profile.SitePath = this.SitePath;
                        profile.UploadedFilesPath = this.UploadedFilesPath;
                        profile.UploadedImagesPath = this.UploadedImagesPath;
                        profile.WorkareaPath = this.WorkareaPath;
                        profile.PrivateCatalog = this.PrivateCatalog;
                        profile.PublishCatalog = this.PublishCatalog;
                        profile.IsSiteLoadBalanced = this.IsSiteLoadBalanced;
                        profile.IsESyncLoadBalancingEnabled = this.IsESyncLoadBalancingEnabled;

                        // Both sides are cast to int because they are different enum types. Only
                        // Standard profiles take the remote server name from this site's
                        // RemoteAddress.
                        if ((int)profile.ProfileType == (int)Jallavik.Cms.Common.EkEnumeration.ESyncProfileType.Standard)
                        {
                            profile.RemoteServerName = this.RemoteAddress;
                        }

                        int webSitePathIndex = this.WebSitePath.ToLower().IndexOf("/workarea");

                        if (webSitePathIndex > 0)
                        {
                            profile.WebSitePath = WebSitePath.Substring(0, webSitePathIndex);
                        }
                        else
                        {
                            profile.WebSitePath = WebSitePath;
                        }
                    }
                }
                else
                {
                    // Mirrors the local branch against RemoteSiteConnString and writes the
                    // Remote-prefixed fields. The data source test sits in an inner if here, but
                    // the outcome is the same.
                    System.Data.SqlClient.SqlConnectionStringBuilder profileConnectionString = new System.Data.SqlClient.SqlConnectionStringBuilder(this.ConnectionInfo);
                    System.Data.SqlClient.SqlConnectionStringBuilder profileRemoteConnectionString = new System.Data.SqlClient.SqlConnectionStringBuilder(profile.RemoteSiteConnString);

                    if (profileConnectionString.InitialCatalog.ToLower() == profileRemoteConnectionString.InitialCatalog.ToLower() ||
                        (!string.IsNullOrEmpty(profileConnectionString.AttachDBFilename) && profileConnectionString.AttachDBFilename.ToLower() == profileRemoteConnectionString.AttachDBFilename.ToLower()))
                    {
                        if (profileConnectionString.DataSource.ToLower() == profileRemoteConnectionString.DataSource.ToLower())
                        {
                            profile.RemoteAssetLibraryPath = this.AssetLibraryPath;
                            profile.RemoteAssetsPath = this.AssetsPath;
                            profile.RemotePrivateAssetsPath = this.PrivateAssetsPath;
                            profile.RemoteSitePath = this.SitePath;
                            profile.RemoteUploadedFilesPath = this.UploadedFilesPath;
                            profile.RemoteUploadedImagesPath = this.UploadedImagesPath;
                            profile.RemoteWorkareaPath = this.WorkareaPath;
                            profile.RemotePrivateCatalog = this.PrivateCatalog;
                            profile.RemotePublishCatalog = this.PublishCatalog;
                            profile.IsRemoteSiteLoadBalanced = this.IsSiteLoadBalanced;
                            profile.IsESyncLoadBalancingEnabled = this.IsESyncLoadBalancingEnabled;

                            // RemoteServerName is set in both branches, so whichever CopyTo call
                            // runs last for a Standard profile decides its value.
                            if ((int)profile.ProfileType == (int)Jallavik.Cms.Common.EkEnumeration.ESyncProfileType.Standard)
                            {
                                profile.RemoteServerName = this.RemoteAddress;
                            }

                            int webSitePathIndex = this.WebSitePath.ToLower().IndexOf("/workarea");

                            if (webSitePathIndex > 0)
                            {
                                profile.RemoteWebSitePath = WebSitePath.Substring(0, webSitePathIndex);
                            }
                            else
                            {
                                profile.RemoteWebSitePath = WebSitePath;
                            }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }
        }
        #endregion

        #region Encrypt/Decrypt methods
        /// <summary>
        /// Leaves every field untouched, after logging a warning, when secure communications are
        /// off. It also does nothing when no calling server name is given.
        /// </summary>
        public void Encrypt(string callingServerName)
        {
            if (!CommonConfig.SecureEWSCommunications())
            {
                DebugWriter.WriteLine("warning", "EWS Communications are not configured to be secured with SSL Certificate Encryption.");
                return;
            }

            if (string.IsNullOrEmpty(callingServerName)) { return; }

            // One detail object is passed for all three fields, and its key and IV are copied back
            // only once at the end. Decrypt likewise uses a single key and IV for every field.
            Jallavik.Sync.Framework.EncryptionDetail encrypted = new Jallavik.Sync.Framework.EncryptionDetail();

            // Empty or null fields are skipped and stay as they are, so a receiver cannot tell an
            // empty value from an encrypted one by emptiness alone.
            if (!string.IsNullOrEmpty(this.ConnectionInfo))
            {
                encrypted.DecryptedString = this.ConnectionInfo;
                this.ConnectionInfo = Jallavik.Sync.Framework.CryptoManager.Encrypt(callingServerName, encrypted).EncryptedString;
            }

            if (!string.IsNullOrEmpty(this.CloudAccountId))
            {
                encrypted.DecryptedString = this.CloudAccountId;
                this.CloudAccountId = Jallavik.Sync.Framework.CryptoManager.Encrypt(callingServerName, encrypted).EncryptedString;
            }

            if (!string.IsNullOrEmpty(this.CloudAccountKey))
            {
                encrypted.DecryptedString = this.CloudAccountKey;
                this.CloudAccountKey = Jallavik.Sync.Framework.CryptoManager.Encrypt(callingServerName, encrypted).EncryptedString;
            }

            // The key and IV are copied back only after all the encryption calls, so this object
            // carries the material that Decrypt on the other side reads.
            if (Jallavik.Sync.Framework.Safe.List(encrypted.EncryptedSymmetricKey))
            {
                this.EncryptedSymmetricKey = encrypted.EncryptedSymmetricKey;
            }

            if (Jallavik.Sync.Framework.Safe.List(encrypted.EncryptedSymmetricIV))
            {
                this.EncryptedSymmetricIV = encrypted.EncryptedSymmetricIV;
            }
        }

        /// <summary>
        /// Reverses Encrypt using the stored key and IV. It returns without change when secure
        /// communications are off, when no target server name is given, or when either array fails
        /// Safe.List, and in that last case the fields keep their encrypted text.
        /// </summary>
        public void Decrypt(string targetServerName)
        {
            if (!CommonConfig.SecureEWSCommunications())
            {
                DebugWriter.WriteLine("warning", "EWS Communications are not configured to be secured with SSL Certificate Encryption.");
                return;
            }

            if (string.IsNullOrEmpty(targetServerName)) { return; }

            if (
                !Jallavik.Sync.Framework.Safe.List(this.EncryptedSymmetricKey) ||
                !Jallavik.Sync.Framework.Safe.List(this.EncryptedSymmetricIV)
               ) { return; }

            // The same key and IV go into one detail that is reused for every field, matching the
            // single pair that Encrypt stored.
            Jallavik.Sync.Framework.EncryptionDetail decrypted = new Jallavik.Sync.Framework.EncryptionDetail();

            decrypted.EncryptedSymmetricKey = this.EncryptedSymmetricKey;
            decrypted.EncryptedSymmetricIV = this.EncryptedSymmetricIV;

            // CryptoManager.Decrypt takes the detail first and the server name second, the reverse
            // of Encrypt's argument order.
            if (!string.IsNullOrEmpty(this.ConnectionInfo))
            {
                decrypted.EncryptedString = this.ConnectionInfo;
                this.ConnectionInfo = Jallavik.Sync.Framework.CryptoManager.Decrypt(decrypted, targetServerName).DecryptedString;
            }

            if (!string.IsNullOrEmpty(this.CloudAccountId))
            {
                decrypted.EncryptedString = this.CloudAccountId;
                this.CloudAccountId = Jallavik.Sync.Framework.CryptoManager.Decrypt(decrypted, targetServerName).DecryptedString;
            }

            if (!string.IsNullOrEmpty(this.CloudAccountKey))
            {
                decrypted.EncryptedString = this.CloudAccountKey;
                this.CloudAccountKey = Jallavik.Sync.Framework.CryptoManager.Decrypt(decrypted, targetServerName).DecryptedString;
            }
        }
        #endregion
    }
}
