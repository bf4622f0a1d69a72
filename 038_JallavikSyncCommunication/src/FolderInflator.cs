/*
 * Expands a package's folder entries into folder sync criteria on the envelope. When the package
 * XML has any FolderDataIdentifier node, the package XML is queried locally through
 * GetPackageFoldersHandler, remotely through the peer's GetPackageFolders service, or both,
 * depending on the sync direction. Every record of each successful, non-empty result is appended
 * to SyncedFolderCriteria without a per-record check, and the list is then de-duplicated. A
 * package without folder nodes leaves the envelope unchanged.
 */
using System.Linq;
using System.Xml.Linq;
using Jallavik.FileSync.Common;
using GetPackageFoldersParameter = Jallavik.FileSync.Common.GetPackageFoldersParameter;

namespace Jallavik.Sync.Communication
{
    internal class FolderInflator : IPackageInflator
    {
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            // locate the folder node(s) in the sync envelope and this is done to check if Folder is included in the package
            var folders = package.CmsPackageDetail.Descendants("FolderDataIdentifier");

            // Determine if we have Folder sync request
            if (folders.Any())
            {
                var connStr = string.Empty;
                GetPackageFoldersResult getPackageFoldersResultLocal = null;
                GetPackageFoldersResult getPackageFoldersResultRemote = null;

                var folderParser = new GetPackageFoldersHandler();
                // The connection string name comes back through the out parameter and is used only
                // by the local handler; the remote call carries its own connection info instead.
                ConnStringHelper.GetConnStringName(
                    SiteDBCommonData.GetInstance(),
                    envelope.SyncProfile.ConnectionInfo,
                    envelope.SyncProfile.SitePath,
                    out connStr);
                var folderParameters = new GetPackageFoldersParameter { ConnectionStringName = connStr, PackageXML = package.CmsPackageDetail.ToString() };

                // Same direction rule as the content pass: Download is local only, Backup is
                // remote only, and Upload is both. Other directions add nothing.
                if (envelope.SyncProfile.SyncDirection == SyncDirection.Download
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    getPackageFoldersResultLocal = folderParser.Execute(folderParameters);
                }

                if (envelope.SyncProfile.SyncDirection == SyncDirection.Backup
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    // The peer is given the package XML plus the remote connection info and site
                    // path, so its folder lookup runs against the remote site.
                    getPackageFoldersResultRemote =
                        RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetPackageFoldersResult>(
                        @"GetPackageFolders",
                        new object[]
                                    {
                                        package.CmsPackageDetail.ToString(),
                                        envelope.SyncProfile.RemoteConnectionInfo,
                                        envelope.SyncProfile.RemoteSitePath
                                    },
                        envelope.SyncProfile.RemoteUrl);
                }

                //Add the contents from the local DB to the package
                if (getPackageFoldersResultLocal != null
                    && getPackageFoldersResultLocal.IsSuccessful()
                    && getPackageFoldersResultLocal.Records.Count > 0)
                {
                    // Unlike the content pass, records are not screened for missing IDs; every
                    // returned folder record is added.
                    for (int r = 0; r < getPackageFoldersResultLocal.Records.Count; r++)
                    {
                        envelope.PackageCriteria.SyncedFolderCriteria.Add(
                            getPackageFoldersResultLocal.Records[r]);
                    }
                }

                //Add the contents from the remote DB to the package
                if (getPackageFoldersResultRemote != null
                    && getPackageFoldersResultRemote.IsSuccessful()
                    && getPackageFoldersResultRemote.Records.Count > 0)
                {
                    for (int r = 0; r < getPackageFoldersResultRemote.Records.Count; r++)
                    {
                        envelope.PackageCriteria.SyncedFolderCriteria.Add(
                            getPackageFoldersResultRemote.Records[r]);
                    }
                }

                // Runs whenever folder nodes exist, even if both queries added nothing. It
                // replaces the list with a copy that has duplicates removed by the element type's
                // equality.
                envelope.PackageCriteria.SyncedFolderCriteria =
                    envelope.PackageCriteria.SyncedFolderCriteria.Distinct().ToList();
            }

            return envelope;
        }
    }
}
