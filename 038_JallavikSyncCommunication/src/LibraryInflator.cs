/*
 * Expands a package's library entries into sync criteria. When the package XML has any
 * LibraryContentIdentifier node, the package XML is resolved locally, by the remote peer's
 * GetPackageLibrary service, or both, according to the sync direction. The returned records are
 * appended to SyncedContentCriteria, the same list the content pass fills, with no per-record
 * filter. The combined list is then de-duplicated. A package without library nodes leaves the
 * envelope unchanged.
 */
using System.Linq;
using System.Xml.Linq;
using Jallavik.FileSync.Common;
using GetPackageLibraryParameter = Jallavik.FileSync.Common.GetPackageLibraryParameter;

namespace Jallavik.Sync.Communication
{
    internal class LibraryInflator : IPackageInflator
    {
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            // locate the content node(s) in the sync envelope and this is done to check if Library is included in the package
            var libraries = package.CmsPackageDetail.Descendants("LibraryContentIdentifier");

            // Determine if we have Library sync request
            if (libraries.Any())
            {
                var connStr = string.Empty;
                // Both results start null, so a direction that selects neither source leaves
                // nothing to add.
                GetPackageLibraryResult getPackageLibraryResultLocal = null;
                GetPackageLibraryResult getPackageLibraryResultRemote = null;

                var libraryParser = new GetPackageLibraryHandler();
                ConnStringHelper.GetConnStringName(
                    SiteDBCommonData.GetInstance(),
                    envelope.SyncProfile.ConnectionInfo,
                    envelope.SyncProfile.SitePath,
                    out connStr);

                var libraryParameters = new GetPackageLibraryParameter { ConnectionStringName = connStr, PackageXML = package.CmsPackageDetail.ToString() };

                // Download uses the local database, Backup the remote peer, and Upload both; each
                // source is queried at most once per call.
                if (envelope.SyncProfile.SyncDirection == SyncDirection.Download
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    getPackageLibraryResultLocal = libraryParser.Execute(libraryParameters);
                }

                if (envelope.SyncProfile.SyncDirection == SyncDirection.Backup
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    // The remote service resolves the same package XML against the remote
                    // connection info and site path from the sync profile.
                    getPackageLibraryResultRemote =
                        RemotePeerCallHelper.GetResultFromRemoteSiteCommService<GetPackageLibraryResult>(
                        @"GetPackageLibrary",
                        new object[]
                                    {
                                        package.CmsPackageDetail.ToString(),
                                        envelope.SyncProfile.RemoteConnectionInfo,
                                        envelope.SyncProfile.RemoteSitePath
                                    },
                        envelope.SyncProfile.RemoteUrl);
                }

                //Add the contents from the local DB to the package
                if (getPackageLibraryResultLocal != null
                    && getPackageLibraryResultLocal.IsSuccessful()
                    && getPackageLibraryResultLocal.Records.Count > 0)
                {
                    // Library records are added to SyncedContentCriteria, not to a separate
                    // library list, so they sit alongside any records the content pass added
                    // earlier.
                    for (int r = 0; r < getPackageLibraryResultLocal.Records.Count; r++)
                    {
                        envelope.PackageCriteria.SyncedContentCriteria.Add(
                            getPackageLibraryResultLocal.Records[r]);
                    }
                }

                //Add the contents from the remote DB to the package
                if (getPackageLibraryResultRemote != null
                    && getPackageLibraryResultRemote.IsSuccessful()
                    && getPackageLibraryResultRemote.Records.Count > 0)
                {
                    for (int r = 0; r < getPackageLibraryResultRemote.Records.Count; r++)
                    {
                        envelope.PackageCriteria.SyncedContentCriteria.Add(
                            getPackageLibraryResultRemote.Records[r]);
                    }
                }

                // This Distinct covers the whole content list, so duplicates between library
                // records and earlier content records are also collapsed, to the extent
                // ContentSyncCriteria equality matches them.
                envelope.PackageCriteria.SyncedContentCriteria =
                    envelope.PackageCriteria.SyncedContentCriteria.Distinct().ToList();
            }

            return envelope;
        }
    }
}
