/*
 * Loads a stored package by the ID in the envelope and fills the envelope's sync criteria from it.
 * InflatePackage returns the envelope untouched when the ID is missing or empty or no package is
 * found. Otherwise it checks which kinds of identifier nodes the package XML contains and runs one
 * inflator per kind present, in a fixed order, passing the envelope from one to the next.
 * GetPackage does the database lookup, and GetEntityXml turns a list of criteria into an
 * XmlDocument with a named root.
 */
using System.Collections.Generic;
using System.Linq;
using System.Xml;
using System.Xml.Linq;
using System.Xml.Serialization;
using Jallavik.FileSync.Common;
using GetPackageParameter = Jallavik.FileSync.Common.GetPackageParameter;

namespace Jallavik.Sync.Communication
{
    /// <summary>
    /// This class is used to expand the package into useable metadata
    /// Hand it a package, it will deliver data
    /// </summary>
    internal static class PackageInflationHelper
    {
        internal static PackageSyncEnvelope InflatePackage(SyncCommunicationScheduledService service, PackageSyncEnvelope envelope)
        {
            // A null ID and Guid.Empty are both rejected here. This also guards the
            // PackageId.Value read in GetPackage, which would throw on a null ID.
            if (!envelope.PackageCriteria.PackageId.HasValue || envelope.PackageCriteria.PackageId==System.Guid.Empty)
            {
                DebugWriter.WriteLine("pkgsync", @"InflatePackage(): A package ID was not supplied");
                return envelope;
            }

            // Returns null when the lookup yields no records; that case is logged and the envelope
            // goes back unchanged.
            var package = GetPackage(envelope);
            if (package == null)
            {
                DebugWriter.WriteLine("pkgsync", @"InflatePackage(): Package could not be found");
                return envelope;
            }

            // Traverse through each part of the package

            var contentData = package.CmsPackageDetail.Descendants("ContentDataIdentifier");
            var libraryData = package.CmsPackageDetail.Descendants("LibraryContentIdentifier");
            var folderData = package.CmsPackageDetail.Descendants("FolderDataIdentifier");
            var templateData = package.CmsPackageDetail.Descendants("TemplateFileIdentifier");
            var packageDefinitionData = package.CmsPackageDetail.Descendants("PackageDataIdentifier");
            var taxonomyData = package.CmsPackageDetail.Descendants("TaxonomyIdentifier");
            var menuData = package.CmsPackageDetail.Descendants("MenuIdentifier");
            var collectionData = package.CmsPackageDetail.Descendants("CollectionIdentifier");

            // Order of addition is execution order: content, library, folder, template, package
            // definition, taxonomy, menu, collection. Content runs before library, and both write
            // to the same content criteria list.
            IList<IPackageInflator> inflators = new List<IPackageInflator>();

            if (contentData.Any())
            {
                inflators.Add(new ContentInflator());
            }

            if (libraryData.Any())
            {
                inflators.Add(new LibraryInflator());
            }

            if (folderData.Any())
            {
                inflators.Add(new FolderInflator());
            }

            if (templateData.Any())
            {
                inflators.Add(new TemplateInflator());
            }

            if (packageDefinitionData.Any())
            {
                inflators.Add(new PackageDefinitionInflator());
            }

            if (taxonomyData.Any())
            {
                inflators.Add(new TaxonomyInflator());
            }

            if (menuData.Any())
            {
                inflators.Add(new MenuInflator());
            }

            if (collectionData.Any())
            {
                inflators.Add(new CollectionInflator());
            }

            // Each inflator receives the envelope returned by the previous one, so later passes
            // see earlier additions.
            foreach (var inflator in inflators)
            {
                // A failing inflator is logged and skipped, and the remaining ones still run. The
                // envelope variable keeps the value it had before the failed call.
                try
                {
                    envelope = inflator.Inflate(service, package, envelope);
                }
                catch (System.Exception exception)
                {
                    DebugWriter.Write($@"Package inflation: {inflator.GetType().Name} failed for package:{envelope.PackageCriteria.PackageId}, ", 2);
                    DebugWriter.Write($@"Exception: {exception.Message}", 2);
                }
            }

            return envelope;
        }

        /// <summary>
        /// Uses the first record of the result when several come back. It returns null when Records
        /// is null or empty.
        /// </summary>
        internal static PackageEntity GetPackage(PackageSyncEnvelope envelope)
        {
            PackageEntity package = null;
            var packageParameters = new GetPackageParameter();
            var connStr = string.Empty;
            ConnStringHelper.GetConnStringName(
                SiteDBCommonData.GetInstance(),
                envelope.SyncProfile.ConnectionInfo,
                envelope.SyncProfile.SitePath,
                out connStr);
            packageParameters.ConnectionStringName = connStr;
            packageParameters.PackageId = envelope.PackageCriteria.PackageId.Value;

            var packageParser = new GetPackageHandler();
            var getPackageResults = packageParser.Execute(packageParameters);
            if (getPackageResults.Records != null && getPackageResults.Records.Count > 0)
            {
                package = getPackageResults.Records[0];
            }

            return package;
        }

        /// <summary>
        /// Returns a package sync criteria as an XML Document using Serializer
        /// </summary>
        internal static XmlDocument GetEntityXml<TEnt>(List<TEnt> packageSyncCriteria, string rootname = @"PackageSyncCriteria")
        {
            // Serializes through a writer obtained from the document's navigator, so the
            // serialized list becomes the document's content.
            var packageSyncCriteriaDoc = new XmlDocument();

            var nav = packageSyncCriteriaDoc.CreateNavigator();
            // The writer returned by AppendChild only commits its nodes to the document when it is
            // closed, so disposal at the end of the using block must happen before the document is
            // returned.
            using (var xmlWrite = nav.AppendChild())
            {
                // The root element is named by rootname instead of the default list element name,
                // for example PackageSyncCriteria when no name is passed.
                var serializer = new XmlSerializer(typeof(List<TEnt>), new XmlRootAttribute(rootname));
                serializer.Serialize(xmlWrite, packageSyncCriteria);
            }

            return packageSyncCriteriaDoc;
        }
    }
}
