/*
 * Builds the local paths of the template files named in a package's XML detail, rooting each one
 * under the sync profile's site path.
 */
using System.Linq;
using Jallavik.FileSync.Common;

namespace Jallavik.Sync.Communication
{
    internal class TemplateInflator : IPackageInflator
    {
        /// <summary>
        /// Project <paramref name="package"/> and update <paramref name="envelope"/> with the data.
        /// </summary>
        public PackageSyncEnvelope Inflate(SyncCommunicationScheduledService service, PackageEntity package, PackageSyncEnvelope envelope)
        {
            var templateIds = package.CmsPackageDetail.Descendants("TemplateFileIdentifier");
            if (templateIds.Any())
            {
                envelope.PackageCriteria.SyncedTemplateFileCriteria = new TemplateFileSyncCriteria();
                var relativePath = envelope.SyncProfile.SitePath + "\\";
                // Leading slashes are trimmed and forward slashes become backslashes before
                // joining. For example, SitePath C:\Sites\Main and FilePath /tpl/home.aspx give
                // C:\Sites\Main\tpl\home.aspx.
                envelope.PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths = templateIds.Select(x => relativePath + ((string)x.Element("FilePath").Value).TrimStart('/').TrimStart('\\').Replace("/", "\\")).ToList();
                // Distinct uses the default string comparison, which is case-sensitive.
                envelope.PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths = envelope.PackageCriteria.SyncedTemplateFileCriteria.LocalFilePaths.Distinct().ToList();
            }

            return envelope;
        }
    }
}
