// Stand-in for AssetManagement, the client of the asset (document-management) server, which no
// package registry serves. There is no asset server here: this client keeps the assets it is
// told about in the process, so what one call stores the next call finds. Only the members the
// CMS code calls, written from those callers.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Jallavik.ASM.AssetConfig;

/// <summary>The kinds of metadata a RemoveMetaDataServerData request names.</summary>
public enum VarEnum { MetadataTypeData, FolderMetaData }

/// <summary>Metadata-type ids a folder gained, changed or lost.</summary>
public class FolderMetaData
{
    public long FolderId { get; set; }
    public long ActualFolderId { get; set; }
    public int LanguageId { get; set; }
    public long[] AddedMetaIds { get; set; } = new long[0];
    public long[] UpdatedMetaIds { get; set; } = new long[0];
    public long[] RemovedMetaIds { get; set; } = new long[0];
}

/// <summary>A metadata type (or folder metadata) that the asset server must stop indexing.</summary>
public class RemoveMetaDataServerData
{
    public VarEnum DataType { get; set; }
    public int Language { get; set; }
    public string MetadataText { get; set; } = "";
    public string MetaName { get; set; } = "";
    public string OldMetaName { get; set; } = "";
    public long MetaID { get; set; }
    public long FolderId { get; set; }
    public string[] MetaNames { get; set; }
}

namespace AssetManagement
{
    public class AssetManagementService
    {
        private class StoredAsset
        {
            public AssetData Data = new AssetData();
            public Hashtable MetaData = new Hashtable();
            public bool IsPrivate;
            public List<string> History = new List<string>();
        }

        private static readonly Dictionary<string, StoredAsset> Assets = new Dictionary<string, StoredAsset>(StringComparer.OrdinalIgnoreCase);
        private static AssetManagementConfig[] _config = new AssetManagementConfig[0];
        private static readonly object Sync = new object();

        private static StoredAsset Find(string assetId)
        {
            lock (Sync)
            {
                StoredAsset asset;
                return assetId != null && Assets.TryGetValue(assetId, out asset) ? asset : null;
            }
        }

        private static StoredAsset Store(AssetMetaData meta, AssetStatus status)
        {
            lock (Sync)
            {
                string id = string.IsNullOrEmpty(meta.AssetID) ? Guid.NewGuid().ToString("N") : meta.AssetID;
                StoredAsset asset;
                if (!Assets.TryGetValue(id, out asset))
                {
                    asset = new StoredAsset();
                    Assets[id] = asset;
                }
                string version = id + ConfigManagerExtension(meta.AssetName);
                if (!string.IsNullOrEmpty(asset.Data.Version))
                    asset.History.Add(asset.Data.Version);
                asset.Data.ID = id;
                asset.Data.Name = meta.AssetName ?? "";
                asset.Data.PublishName = meta.AssetName ?? "";
                asset.Data.Handle = (meta.ParentFolderPath ?? "").Replace(",", "/") + "/" + version;
                asset.Data.Storage = meta.ParentFolderPath ?? "";
                asset.Data.Version = version;
                asset.Data.Status = status;
                meta.AssetID = id;
                meta.AssetVersion = version;
                return asset;
            }
        }

        private static string ConfigManagerExtension(string name)
        {
            string extension = ConfigManager.GetExtensionFromName(name);
            return extension.Length > 0 ? "." + extension : "";
        }

        public AssetData GetInfo(string assetId) => Find(assetId)?.Data ?? new AssetData { ID = assetId ?? "" };

        public AssetData GetAssetData(string assetId) => GetInfo(assetId);

        /// <summary>File name, extension and MIME type of a stored version (the version name carries the extension).</summary>
        public AssetFileInformation GetFileInformation(string version)
        {
            string extension = ConfigManager.GetExtensionFromName(version);
            return new AssetFileInformation
            {
                FileName = version ?? "",
                FileExtension = extension,
                MimeType = ConfigManager.GetMimeTypeForExt(extension),
                ImageUrl = ""
            };
        }

        /// <summary>The markup that shows the asset: a link to its stored version.</summary>
        public string GetViewUI(string assetId, InstanceType instance, string version, UIType ui)
        {
            StoredAsset asset = Find(assetId);
            string file = !string.IsNullOrEmpty(version) ? version : asset?.Data.Version ?? assetId ?? "";
            string name = System.Web.HttpUtility.HtmlEncode(asset?.Data.Name ?? file);
            string url = System.Web.HttpUtility.HtmlAttributeEncode((asset?.IsPrivate == true ? "privateassets/" : "assets/") + file);
            if (ui == UIType.Image || ui == UIType.ImageViewSelection)
                return "<img src=\"" + url + "\" alt=\"" + name + "\" />";
            return "<a href=\"" + url + "\">" + name + "</a>";
        }

        public string[] GetMultipleViewUI(string[] assetIds, InstanceType instance, string[] versions, UIType ui)
        {
            var result = new string[assetIds?.Length ?? 0];
            for (int i = 0; i < result.Length; i++)
                result[i] = GetViewUI(assetIds[i], instance, versions != null && i < versions.Length ? versions[i] : "", ui);
            return result;
        }

        public bool Create(AssetMetaData meta, int status)
        {
            Store(meta, (AssetStatus)status);
            return true;
        }

        public CreateMultipleResult[] CreateMultiple(AssetMetaData[] metas, short status, bool isPrivate)
        {
            return (metas ?? new AssetMetaData[0]).Select(meta =>
            {
                StoredAsset asset = Store(meta, (AssetStatus)status);
                asset.IsPrivate = isPrivate;
                return new CreateMultipleResult { AssetID = asset.Data.ID, Version = asset.Data.Version, ErrorMessage = "" };
            }).ToArray();
        }

        public bool Update(AssetMetaData meta, int status)
        {
            Store(meta, (AssetStatus)status);
            return true;
        }

        /// <summary>The uploaded file becomes the new version of the original asset.</summary>
        public bool CopyReplace(AssetMetaData meta, string originalAssetId, int status)
        {
            meta.AssetID = originalAssetId;
            Store(meta, (AssetStatus)status);
            return true;
        }

        public CopyMultipleResult[] CopyMultiple(string[] assetIds, int status)
        {
            return (assetIds ?? new string[0]).Select(id =>
            {
                StoredAsset source = Find(id);
                var meta = new AssetMetaData { AssetName = source?.Data.Name ?? "", ParentFolderPath = source?.Data.Storage ?? "" };
                StoredAsset copy = Store(meta, (AssetStatus)status);
                return new CopyMultipleResult { AssetID = copy.Data.ID, Version = copy.Data.Version };
            }).ToArray();
        }

        public bool UpdateAssetRevision(string assetId, AssetStatus status, bool keepVersion)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return false;
            asset.Data.Status = status;
            return true;
        }

        public bool SetState(string assetId, int status, bool isPrivate)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return false;
            asset.Data.Status = (AssetStatus)status;
            asset.IsPrivate = isPrivate;
            return true;
        }

        public bool SetMoveState(string assetId, int status, bool isPrivate, string parentFolderPath)
        {
            if (!SetState(assetId, status, isPrivate)) return false;
            Find(assetId).Data.Storage = parentFolderPath ?? "";
            return true;
        }

        public bool Delete(string assetId)
        {
            lock (Sync) return assetId != null && Assets.Remove(assetId);
        }

        public bool CheckOut(string assetId) => UpdateAssetRevision(assetId, AssetStatus.Checkout, true);

        public bool UndoCheckOut(string assetId) => UpdateAssetRevision(assetId, AssetStatus.CheckedIn, true);

        /// <summary>Drops the asset's earlier versions (all of them, or the one named).</summary>
        public bool PurgeHistory(string assetId, PurgeHistoryType type, string version)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return false;
            if (type == PurgeHistoryType.AllHistory) asset.History.Clear();
            else asset.History.Remove(version);
            return true;
        }

        /// <summary>The stored versions of the asset whose name holds the text.</summary>
        public string[] SearchHistoryData(string text, string assetId)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return new string[0];
            return asset.History.Where(v => string.IsNullOrEmpty(text) || v.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0).ToArray();
        }

        public bool SetDocumentMetaData(string assetId, Hashtable metaData)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return false;
            foreach (DictionaryEntry entry in metaData)
                asset.MetaData[entry.Key] = entry.Value;
            return true;
        }

        public bool SetNewAssetHandle(string assetId, string handle)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null) return false;
            asset.Data.Handle = handle ?? "";
            return true;
        }

        /// <summary>The assets whose name or metadata holds the search string.</summary>
        public SearchData[] Search(AssetSearchRequestData request)
        {
            string text = request?.SearchString ?? "";
            lock (Sync)
            {
                return Assets.Values
                    .Where(a => text.Length == 0 || a.Data.Name.IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0
                                || a.MetaData.Values.Cast<object>().Any(v => Convert.ToString(v).IndexOf(text, StringComparison.OrdinalIgnoreCase) >= 0))
                    .Skip(Math.Max(0, request?.RecordToStart ?? 0))
                    .Select(a => new SearchData { ID = a.Data.ID, Rank = 1, Size = 0 })
                    .ToArray();
            }
        }

        public AssetManagementConfig[] GetConfigData() => _config;

        /// <summary>The configuration, read again; this client holds it in the process, so it is the same.</summary>
        public AssetManagementConfig[] GetForceReadConfigData(bool force) => _config;

        public string GetUserDomain() => DocumentManagerData.Instance.UserDomain;

        /// <summary>The markup that edits the asset: a link to its current version.</summary>
        public string GetEditUI(string assetId, UIType ui) => GetViewUI(assetId, InstanceType.Edit, "", ui);

        /// <summary>Makes an earlier version the current one again.</summary>
        public bool RestoreHistory(string assetId, string version)
        {
            StoredAsset asset = Find(assetId);
            if (asset == null || !asset.History.Contains(version)) return false;
            asset.History.Remove(version);
            asset.History.Add(asset.Data.Version);
            asset.Data.Version = version;
            return true;
        }

        /// <summary>Nothing is indexed apart from the assets' own metadata, which is always current.</summary>
        public bool ReIndexAllDocs(long configId) => true;

        public bool SetConfigData(AssetManagementConfig[] config)
        {
            _config = (config ?? new AssetManagementConfig[0]).Where(c => c != null).ToArray();
            return true;
        }

        /// <summary>Nothing is indexed apart from the assets' own metadata, so there is nothing to update.</summary>
        public bool UpdateMetaDataForFolder(FolderMetaData folderMeta) => folderMeta != null;

        /// <summary>Removes the named metadata from every asset.</summary>
        public bool RemoveMetadataType(RemoveMetaDataServerData data)
        {
            if (data == null) return false;
            lock (Sync)
            {
                foreach (StoredAsset asset in Assets.Values)
                    asset.MetaData.Remove(data.MetaName ?? "");
            }
            return true;
        }
    }
}
