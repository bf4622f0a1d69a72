/*
 * Checks two things about site storage. First, the site's Web.config registers the local file
 * services as the unnamed Unity registrations and the Azure and Amazon services under their names.
 * Second, a site URL is split into a container and a blob path by its first folder, with the Azure
 * and S3 helpers agreeing on the result.
 */
using System.Configuration;
using System.IO;
using Jallavik.Cloud.Amazon.Storage;
using Jallavik.Cloud.Azure;
using Jallavik.Cloud.Azure.Storage;
using Jallavik.Storage;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;
using Xunit;

namespace Jallavik.Cloud.Tests
{
    /// <summary>The site's storage section and the rules by which the cloud back-ends place a site path in a container.</summary>
    public class StorageJoinTests
    {
        [Fact]
        public void TheSitesStorageSectionNamesTheCloudFileServicesAndKeepsTheLocalOnesAsDefault()
        {
            // The path climbs five folders from the test output folder to the site project's
            // Web.config, so the test depends on the repository's folder layout.
            string webConfig = Path.GetFullPath(Path.Combine(System.AppDomain.CurrentDomain.BaseDirectory, "../../../../../029_JallavikCmsUXSiteWeb/Web.config"));
            // OpenMappedExeConfiguration reads an arbitrary file as a configuration, so a
            // web.config can be loaded outside a web host.
            var configuration = ConfigurationManager.OpenMappedExeConfiguration(new ExeConfigurationFileMap { ExeConfigFilename = webConfig }, ConfigurationUserLevel.None);
            var container = new UnityContainer().LoadConfiguration((UnityConfigurationSection)configuration.GetSection("unity.storage"), "storageContainer");

            // The unnamed registration is the local service; the cloud ones are only reached by
            // name.
            Assert.IsType<FileService>(container.Resolve<IFileService>());
            Assert.IsType<CloudFileService>(container.Resolve<IFileService>("azure"));
            Assert.IsType<CloudDirectoryService>(container.Resolve<IDirectoryService>("azure"));
            Assert.IsType<S3FileService>(container.Resolve<IFileService>("amazon"));
            Assert.IsType<S3DirectoryService>(container.Resolve<IDirectoryService>("amazon"));
        }

        /// <summary>
        /// Rows: the first folder becomes the container, and the rest is URL-decoded and lowercased
        /// ("Logo%20One.PNG" becomes "logo one.png"). For dmdata only the file name is kept. For
        /// assetlibrary the path is kept from the GUID folder on. An unknown folder fails with an
        /// empty container, and the URL comes back with its double slash collapsed.
        /// </summary>
        [Theory]
        [InlineData("http://site/uploadedimages/Photos/Logo%20One.PNG", true, "uploadedimages", "photos/logo one.png")]
        [InlineData("http://site/privateassets/12/a.doc", true, "privateassets", "12/a.doc")]
        [InlineData("http://site/assets/12/a.doc", true, "assets", "12/a.doc")]
        [InlineData("http://site/dmdata/x/y/report.pdf", true, "dmdata", "report.pdf")]
        [InlineData("http://site/assetlibrary/a/3f2504e0-4f89-11d3-9a0c-0305e82c3301/b/c.txt", true, "assetlibrary", "3f2504e0-4f89-11d3-9a0c-0305e82c3301/b/c.txt")]
        [InlineData("http://site/myassets/a.doc", false, "", "http:/site/myassets/a.doc")]
        public void ASitePathGoesToTheContainerItsFolderNames(string path, bool found, string container, string blob)
        {
            string blobPath, containerName;
            Assert.Equal(found, AzureStorageHelper.TryConvertPath(path, out blobPath, out containerName));
            Assert.Equal(container, containerName);
            Assert.Equal(blob, blobPath);

            // The S3 back-end keeps the same containers as the first folder of the key.
            string key;
            Assert.Equal(found, Amazon.S3Helper.TryConvertS3Path(path, out key));
            // On failure the S3 key matches the blob path the Azure helper gave back.
            Assert.Equal(found ? container + "/" + blob : blob, key);
        }
    }
}
