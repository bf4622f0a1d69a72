/*
 * Expands a package's content entries into content sync criteria on the envelope. When the package
 * XML has any ContentDataIdentifier node, the sync direction picks the source of the XML query: a
 * local handler, the remote peer's GetPackageContents service, or both. Records from each
 * successful, non-empty result are appended to SyncedContentCriteria, but only when both their
 * content ID and language are positive. The list is then de-duplicated. A package without such
 * nodes leaves the envelope unchanged.
 */
using System.Linq;
using System.Xml.Linq;
using Jallavik.FileSync.Common;
using GetPackageContentsParameter = Jallavik.FileSync.Common.GetPackageContentsParameter;

namespace Jallavik.Sync.Communication
{
    internal class ContentInflator : IPackageInflator
    {
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            // locate the content node(s) in the sync envelope and this is done to check if content is included in the package
            var contents = package.CmsPackageDetail.Descendants("ContentDataIdentifier");

            // Determine if we have Content sync request
            if (contents.Any())
            {
                // Filled through GetConnStringName's out parameter from the profile's connection
                // info and site path; only the local query uses it.
                var connStr = string.Empty;
                GetPackageContentsResult getPackageContentsResultLocal = null;
                GetPackageContentsResult getPackageContentsResultRemote = null;

                var contentParser = new GetPackageContentsHandler();

                ConnStringHelper.GetConnStringName(
                    SiteDBCommonData.GetInstance(),
                    envelope.SyncProfile.ConnectionInfo,
                    envelope.SyncProfile.SitePath,
                    out connStr);

                var contentParameters = new GetPackageContentsParameter
                {
                    ConnectionStringName = connStr,
                    PackageXML = package.CmsPackageDetail.ToString()
                };

                // Download reads only the local database, Backup reads only the remote peer, and
                // Upload reads both. Any other direction leaves both results null, so nothing is
                // added, but the list is still de-duplicated below.
                if (envelope.SyncProfile.SyncDirection == SyncDirection.Download
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    getPackageContentsResultLocal = contentParser.Execute(contentParameters);
                }

                if (envelope.SyncProfile.SyncDirection == SyncDirection.Backup
                    || envelope.SyncProfile.SyncDirection == SyncDirection.Upload)
                {
                    // The peer receives the raw package XML together with the remote connection
                    // info and site path, so it resolves the package against its own database and
                    // site.
                    getPackageContentsResultRemote =
                        RemotePeerCallHelper.GetResultFromRemoteSiteCommService<
                            GetPackageContentsResult>(
                                @"GetPackageContents",
                                new object[]
                                    {
                                        package.CmsPackageDetail.ToString(),
                                        envelope.SyncProfile.RemoteConnectionInfo,
                                        envelope.SyncProfile.RemoteSitePath
                                    },
                                envelope.SyncProfile.RemoteUrl);
                }

                //Add the contents from the local DB to the package
                if (getPackageContentsResultLocal != null
                    && getPackageContentsResultLocal.IsSuccessful()
                    && getPackageContentsResultLocal.Records.Count > 0)
                {
                    // Local records are appended before remote ones. A null, failed or empty
                    // result is skipped without any log entry.
                    for (var r = 0; r < getPackageContentsResultLocal.Records.Count; r++)
                    {
                        // Each record is checked on its own: a failing record is logged and
                        // dropped, and the rest of that result is still added.
                        if (HasConsistentData(getPackageContentsResultLocal.Records[r]))
                        {
                            envelope.PackageCriteria.SyncedContentCriteria.Add(
                                getPackageContentsResultLocal.Records[r]);
                        }
                        else
                        {
                            DebugWriter.WriteLine(
                                @"Item removed during local inflation due to missing data in package");
                        }
                    }
                }

                //Add the contents from the remote DB to the package
                if (getPackageContentsResultRemote != null
                    && getPackageContentsResultRemote.IsSuccessful()
                    && getPackageContentsResultRemote.Records.Count > 0)
                {
                    for (var r = 0; r < getPackageContentsResultRemote.Records.Count; r++)
                    {
                        if (HasConsistentData(getPackageContentsResultRemote.Records[r]))
                        {
                            envelope.PackageCriteria.SyncedContentCriteria.Add(
                                getPackageContentsResultRemote.Records[r]);
                        }
                        else
                        {
                            DebugWriter.WriteLine(
                                @"Item removed during remote inflation due to missing data in package");
                        }
                    }
                }

                // Distinct uses ContentSyncCriteria's own equality, so a record returned by both
                // the local and remote queries collapses to one entry only if that type treats the
                // two as equal. The list is replaced by a new one.
                envelope.PackageCriteria.SyncedContentCriteria =
                    envelope.PackageCriteria.SyncedContentCriteria.Distinct().ToList();
            }

            return envelope;
        }

        private bool HasConsistentData(ContentSyncCriteria criteria)
        {
            // Both values must be positive. ContentId 12 with language 1 passes, while ContentId
            // 12 with language 0 fails, and so does ContentId 0 with any language.
            return criteria.ContentId > 0 && criteria.ContentLanguage > 0;
        }
    }
}
