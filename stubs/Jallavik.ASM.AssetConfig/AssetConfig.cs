// Stand-in for the Jallavik.ASM.AssetConfig library (the asset server's shared types: states,
// views, search requests, file information), which no package registry serves. Only the members
// the CMS code calls, written from those callers.
using System;
using System.IO;

namespace Jallavik.ASM.AssetConfig
{
    public enum InstanceType { Edit, Working, Live, View, Version, Published, Library, History }

    public enum UIType { LocationBased, Image, Static, Preview, View, LinkOnly, LibraryUI, ImageViewSelection, Full, ContextBased }

    public enum AssetStatus { CheckedIn, Checkout, Staged, PreApproval, Pdf, Html, Published, Approved, error, Pending }

    public enum PurgeHistoryType { Document, AllHistory }

    public enum ActionToPerform { tran, publish, tran_publish, distribute, dist, dist_to_pdf, Delete, actionDeleteFolder, Category, Forum_Notify, PDF_Manager_Write, Delete_Jallavik_Communities_Folder, FolderSecurityChange, DeleteLibrary }

    public enum ConfigType
    {
        File, Application, Document, HtmlTemplate, Icon, Image, ImageList, Other, Screenshot, Slideshow, Video,
        Server_URL, PDF_GENERATOR, Dms_DefaultAppDomain, Dms_DefaultMimeTypes, Dms_TemporaryAssetStorageFolder, Dms_DraftStorageLocation,
        Dms_TemporaryStorage_AuthorizedUser, Dms_TemporaryStorage_PasswordOfAuthorizedUser, Dms_UserDomains, Dms_TemporaryStorage_LoadBalanced,
        Barton_DMS_AssetLibrary_CatalogLocation_d30292D, Barton_DMS_AssetLibrary_CatalogName_d30292C
    }

    public enum enComparision { isEqual, Contains, isBetween, isLessThanOrEqualTo, isGreaterThanOrEqualTo }

    public enum enQueryType { AND, OR, AND_Condition, OR_Condition, ExactPhrase, AllWords, AnyWords, KEYWORD, Wildcard }

    public enum enSortOrder { Relevance }

    public enum enSearchOrder { Ascending, Descending, ASC, DESC }

    public enum enSearchInstance { Content, DMS }

    /// <summary>What the asset server tells about a stored file version.</summary>
    public class AssetFileInformation
    {
        public string FileName { get; set; } = "";
        public string FileExtension { get; set; } = "";
        public string MimeType { get; set; } = "";
        public string ImageUrl { get; set; } = "";
    }

    /// <summary>An asset as the asset server keeps it.</summary>
    public class AssetData
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public string Handle { get; set; } = "";
        public string PublishName { get; set; } = "";
        public string Storage { get; set; } = "";
        public string Version { get; set; } = "";
        public AssetStatus Status { get; set; }

        /// <summary>Callers that keep the answer as text get the asset's handle.</summary>
        public static implicit operator string(AssetData data) => data?.Handle ?? "";

        /// <summary>
        /// Fills this from the asset's row of AssetDataTable in the site database (connection string
        /// Jallavik.DbConnection); nothing changes when the asset has no row.
        /// </summary>
        public void AssetDataFromAssetID(string assetID)
        {
            var db = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory().Create("Jallavik.DbConnection");
            var cmd = db.GetSqlStringCommand("SELECT ID, Name, Handle, PublishName, Storage, Version FROM AssetDataTable WHERE ID = @id");
            db.AddInParameter(cmd, "id", System.Data.DbType.String, assetID);
            using (System.Data.IDataReader reader = db.ExecuteReader(cmd))
            {
                if (!reader.Read())
                    return;
                ID = Convert.ToString(reader[0]);
                Name = Convert.ToString(reader[1]);
                Handle = Convert.ToString(reader[2]);
                PublishName = Convert.ToString(reader[3]);
                Storage = Convert.ToString(reader[4]);
                Version = Convert.ToString(reader[5]);
            }
        }
    }

    /// <summary>What a client hands the asset server to create or update an asset.</summary>
    public class AssetMetaData
    {
        public string ClientID { get; set; } = "";
        public string AssetType { get; set; } = "";
        public string AssetName { get; set; } = "";
        public string AssetID { get; set; } = "";
        public string Language { get; set; } = "";
        public string ParentFolderPath { get; set; } = "";
        public string AssetVersion { get; set; } = "";
        public string ErrorMessage { get; set; } = "";
    }

    public class AssetManagementConfig
    {
        public ConfigType ConfigType { get; set; }
        public string ConfigData { get; set; } = "";
    }

    public class CreateMultipleResult
    {
        public string AssetID { get; set; } = "";
        public string Version { get; set; } = "";
        public string ErrorMessage { get; set; } = "";
    }

    public class CopyMultipleResult
    {
        public string AssetID { get; set; } = "";
        public string Version { get; set; } = "";
    }

    public class SearchMetaData
    {
        public string MetaDataName { get; set; } = "";
        public enComparision CompareType { get; set; }
        public string MetaDataLowValue { get; set; } = "";
        public string MetaDataHighValue { get; set; } = "";
    }

    public class AssetSearchRequestData
    {
        public string AssetType { get; set; } = "";
        public string ClientID { get; set; } = "";
        public string Language { get; set; } = "";
        public enQueryType QueryType { get; set; }
        public enSearchInstance SearchInstance { get; set; }
        public SearchMetaData[] SearchMetaDataArray { get; set; }
        public enSearchOrder SearchOrder { get; set; }
        public string SearchString { get; set; } = "";
        public enSortOrder SortOrder { get; set; }
        public long FolderID { get; set; }
        public int RecordToStart { get; set; }
    }

    public class SearchData
    {
        public string ID { get; set; } = "";
        public double Rank { get; set; }
        public long Size { get; set; }
    }

    /// <summary>
    /// The settings of the document-management server this site talks to; also the
    /// "DocumentManagerData" section of a site's web.config (storage location, e-sync load balancing).
    /// </summary>
    public class DocumentManagerData : System.Configuration.ConfigurationSection
    {
        public static DocumentManagerData Instance { get; set; } = new DocumentManagerData();

        /// <summary>The folder the site's asset library is stored in (attribute storageLocation).</summary>
        [System.Configuration.ConfigurationProperty("storageLocation", DefaultValue = "")]
        public string StorageLocation => (string)this["storageLocation"];

        /// <summary>1 when e-sync runs load balanced for the site (attribute eSyncLoadBalanced).</summary>
        [System.Configuration.ConfigurationProperty("eSyncLoadBalanced", DefaultValue = 0)]
        public int ESyncLoadBalanced => (int)this["eSyncLoadBalanced"];

        /// <summary>The server's id; the setting ek_DocumentServerID, else this machine's name.</summary>
        public string ServerID => System.Configuration.ConfigurationManager.AppSettings["ek_DocumentServerID"] ?? Environment.MachineName;

        public string UserDomain => System.Configuration.ConfigurationManager.AppSettings["ek_UserDomain"] ?? "";

        /// <summary>1 when the setting ek_LoadBalanced says the site runs on several servers.</summary>
        public int LoadBalanced => System.Configuration.ConfigurationManager.AppSettings["ek_LoadBalanced"] == "1" ? 1 : 0;

        /// <summary>The folder uploaded assets are written to (attribute webSharePath), rooted or under the application.</summary>
        [System.Configuration.ConfigurationProperty("webSharePath", DefaultValue = "assets\\")]
        public string WebSharePath => (string)this["webSharePath"];

        /// <summary>The file types the asset library takes, as a comma list of patterns (attribute fileTypes).</summary>
        [System.Configuration.ConfigurationProperty("fileTypes", DefaultValue = "*.doc,*.docx,*.xls,*.xlsx,*.ppt,*.pptx,*.pdf,*.txt,*.rtf,*.jpg,*.jpeg,*.gif,*.png,*.zip")]
        public string FileTypes => (string)this["fileTypes"];
    }

    /// <summary>File-type knowledge of the asset server.</summary>
    public static class ConfigManager
    {
        /// <summary>The separator between a storage folder and a file name.</summary>
        public static readonly char pathChar = Path.DirectorySeparatorChar;

        /// <summary>The name this server's asset store goes by: the document server id.</summary>
        public static string GetNameForStore() => DocumentManagerData.Instance.ServerID;

        /// <summary>The name an asset is published under: its publish name when it has one.</summary>
        public static string GetPublishAssetName(string storedName, string publishName) => string.IsNullOrEmpty(publishName) ? storedName ?? "" : publishName;

        public static string GetExtensionFromName(string fileName) => Path.GetExtension(fileName ?? "").TrimStart('.').ToLowerInvariant();
        public static string GetExtensionFromNameWithDot(string fileName) => GetExtensionFromName(fileName).Length == 0 ? "" : "." + GetExtensionFromName(fileName);

        public static string GetMimeTypeForExt(string extension) => System.Web.MimeMapping.GetMimeMapping("file." + (extension ?? "").TrimStart('.'));

        public static bool IsImageAsset(string fileName) => GetMimeTypeForExt(GetExtensionFromName(fileName)).StartsWith("image/", StringComparison.Ordinal);

        public static bool IsOfficeDoc(string fileName)
        {
            switch (GetExtensionFromName(fileName))
            {
                case "doc": case "docx": case "xls": case "xlsx": case "ppt": case "pptx": case "vsd": case "vsdx": case "pub": case "rtf":
                    return true;
                default:
                    return false;
            }
        }

        public static bool IsMultiMediaDoc(string fileName)
        {
            string mime = GetMimeTypeForExt(GetExtensionFromName(fileName));
            return mime.StartsWith("audio/", StringComparison.Ordinal) || mime.StartsWith("video/", StringComparison.Ordinal);
        }
    }
}

namespace Jallavik.ASM.AssetConfig
{
    /// <summary>The metadata of one asset file; the CMS code only keeps lists of them (FolderPathMetaList).</summary>
    public class MetaDataForFile
    {
    }
}

namespace Jallavik.ASM.AssetConfig
{
    /// <summary>Conversions of values read from the database.</summary>
    public static class DataUtil
    {
        /// <summary>The member of enumType that value names (case ignored).</summary>
        public static object StringToEnum(Type enumType, string value)
        {
            return Enum.Parse(enumType, value.Trim(), true);
        }
    }
}

namespace Jallavik.ASM.AssetConfig.Utilities
{
    /// <summary>The asset server's event log; here the warnings go to the trace listeners.</summary>
    public static class LogUtils
    {
        public static void logWarningEvent(string message)
        {
            System.Diagnostics.Trace.TraceWarning(message);
        }
    }

    /// <summary>Paths of the running application.</summary>
    public static class UrlHelper
    {
        /// <summary>The application's physical root folder, ending in a separator.</summary>
        public static string GetAppPhysicalPath()
        {
            string root = System.Web.HttpRuntime.AppDomainAppPath ?? System.AppDomain.CurrentDomain.BaseDirectory;
            return root.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) ? root : root + System.IO.Path.DirectorySeparatorChar;
        }
    }
}
