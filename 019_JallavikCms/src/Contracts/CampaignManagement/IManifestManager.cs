namespace Jallavik.Cms.Contracts.CampaignManagement
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Contract for packing a page with its dependent items into a package archive and unpacking it
    /// again elsewhere.
    /// </summary>
    public interface IManifestManager : ICmsObject
    {
        /// <summary>
        /// Returns every stored manifest.
        /// </summary>
        List<ManifestData> GetList();
        /// <summary>
        /// Returns only the manifests for result pages, a subset of GetList.
        /// </summary>
        List<ManifestData> GetResultPageManifestList();
        /// <summary>
        /// Looks up one manifest by its Guid identifier.
        /// </summary>
        ManifestData GetItem(Guid id);
        /// <summary>
        /// Packs a page along with its dependent items into a zip archive file (i.e. ASDP package).
        /// </summary>
        /// <param name="pageId">ID of the page to be packed.</param>
        /// <returns>ManifestData of what was packed.</returns>
        ManifestData PackPage(long pageId);

        /// <summary>
        /// Packs a page along with its dependent items into a zip archive file (i.e. ASDP package).
        /// </summary>
        /// <param name="pageId">ID of the page to be packed.</param>
        /// <param name="saveManifestXml">If true, saved the manifest as a file in the zip package</param>
        /// <returns>ManifestData of what was packed.</returns>
        ManifestData PackPage(long pageId, bool saveManifestXml = false);

        /// <summary>
        /// Unpacks an ASDP archive to the given folder.
        /// </summary>
        /// <param name="manifestId">ID of the manifest</param>
        /// <param name="folderId">Folder ID for where to save the unpacked pages.</param>
        /// <param name="wireframeId">Out param of the wireframe that belongs to the package</param>
        /// <param name="templateId">Out param of the template id that belongs to the package</param>
        /// <param name="dependDataList">The dependent data list that belongs to the manifest</param>
        /// <returns>The page data of the unpacked page.</returns>
        PageData UnpackManifest(Guid manifestId, long folderId, out long wireframeId, out long templateId, List<DependentData> dependDataList = null);

        /// <summary>
        /// Unpacks an ASDP archive to the given folder.
        /// </summary>
        /// <param name="manifest">The manifest</param>
        /// <param name="folderId">Folder ID for where to save the unpacked pages.</param>
        /// <param name="wireframeId">Out param of the wireframe that belongs to the package</param>
        /// <param name="templateId">Out param of the template id that belongs to the package</param>
        /// <returns>The page data of the unpacked page.</returns>
        PageData UnpackManifest(ManifestData manifest, long folderId, out long wireframeId, out long templateId);

        /// <summary>
        /// Persists the given manifest and returns it as stored, so callers should use the returned
        /// object.
        /// </summary>
        ManifestData SaveManifest(ManifestData manifestData);
    }
}
