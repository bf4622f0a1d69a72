/*
 * Lists landing page and result page manifests by finding every file named manifest.xml under the
 * site's LandingPages folder or its ResultPagesManifests subfolder, including all subdirectories,
 * and deserializing each into ManifestData. Both public lists run through GetManifestLists, which
 * reads files via the directory and file services. These services are injected by the internal
 * constructor or created with default implementations on first use. A manifest that cannot be read
 * or deserialized is logged and skipped, so one bad file does not stop the others from being
 * listed.
 */
namespace Jallavik.Cms.BusinessObjects.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using Jallavik.Cms.Contracts.CampaignManagement;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Widget.Serialization;
    using Jallavik.Storage;

    /// <summary>
    /// Access layer for landing page manifests.
    /// </summary>
    internal class ManifestDal : Jallavik.Cms.DataIO.BaseBusinessDal, IManifestDal
    {
        private Jallavik.Storage.IDirectoryService _directoryService;
        private Jallavik.Storage.IFileService _fileService;

        public ManifestDal(Jallavik.Cms.Common.EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        /// <summary>
        /// Takes the storage services directly, so file access can be supplied by the caller
        /// instead of the default implementations.
        /// </summary>
        internal ManifestDal(
            Jallavik.Cms.IRequestInfoProvider requestInformation,
            Jallavik.Storage.IDirectoryService directoryService,
            Jallavik.Storage.IFileService fileService)
            : base(requestInformation.GetRequestInformation())
        {
            _directoryService = directoryService;
            _fileService = fileService;
        }

        private Jallavik.Storage.IDirectoryService DirectoryService
        {
            get
            {
                return _directoryService ?? (_directoryService = new Jallavik.Storage.DirectoryService());
            }
        }

        private Jallavik.Storage.IFileService FileService
        {
            get
            {
                return _fileService ?? (_fileService = new Jallavik.Storage.FileService());
            }
        }

        public List<ManifestData> GetList()
        {
            try
            {
                var landingPageManifestPath = System.IO.Path.Combine(RequestInformation.PhysicalSitePath, "LandingPages");
                return this.GetManifestLists(landingPageManifestPath);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<ManifestData> GetResultPageList()
        {
            try
            {
                // The result page folder lies inside the LandingPages folder, so the manifests
                // listed here are also found by the recursive search in GetList.
                var resultPageManifestPath = System.IO.Path.Combine(RequestInformation.PhysicalSitePath, "LandingPages/ResultPagesManifests");
                return this.GetManifestLists(resultPageManifestPath, true);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        private List<ManifestData> GetManifestLists(string folderPath, bool isResultPage = false)
        {
            try
            {
                var manifests = new List<ManifestData>();
                var manifestFilePaths = DirectoryService.GetFiles(folderPath, "manifest.xml", System.IO.SearchOption.AllDirectories);
                foreach (var mFilePath in manifestFilePaths)
                {
                    Stream stream = null;
                    try
                    {
                        stream = FileService.DownloadStream(mFilePath);
                        // Seekable streams are rewound so the whole file is read from its start.
                        if (stream.CanSeek)
                        {
                            stream.Position = 0;
                        }

                        using (StreamReader reader = new StreamReader(stream))
                        {
                            ManifestData manifestData = PBXmlSerializer.DeserializeObject<ManifestData>(reader.ReadToEnd());
                            // A manifest is marked as a result page when its lowercased path
                            // contains the result page folder segment or the caller asked for
                            // result pages. A manifest at
                            // ...\LandingPages\ResultPagesManifests\Promo\manifest.xml is
                            // therefore flagged even when GetList finds it.
                            manifestData.IsResultPage = mFilePath.ToLower().Contains(@"landingpages\resultpagesmanifests\") | isResultPage;
                            manifests.Add(manifestData);
                        }
                    }
                    catch (Exception ex)
                    {
                        Log.WriteError(ex);
                    }
                    finally
                    {
                        if (stream != null)
                        {
                            stream.Dispose();
                        }
                    }
                }

                return manifests;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }
    }
}
