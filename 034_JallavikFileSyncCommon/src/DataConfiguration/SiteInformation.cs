/*
 * Holds one site's settings as a serializable set of plain properties: names, port, web and
 * physical paths, SMTP details, catalog names, asset and upload locations, version strings,
 * load-balance numbers, a sync-queue flag and cloud storage fields. Every property stores and
 * returns its own backing field unchanged, except SitePort, which turns "80" into an empty string
 * on the way in. IsSiteEqual is the one method with logic. It treats two instances as the same
 * site when their stored port strings and physical paths match exactly. Nothing is validated or
 * derived, so callers can fill the fields in any order.
 */
using System;

namespace Jallavik.FileSync.Common.DataConfiguration
{
    /// <summary>
    /// Site Information TObject
    /// </summary>
    [Serializable]
   public class SiteInformation
   {
      /// <summary>
      /// Decides if this is the same site or not (port, physicalpath)
      /// </summary>
      /// <param name="compared">The site to be compared against, this should be a newly created one that doesn't exist in the dataset (can be newly removed).</param>
      /// <returns>true if comparisons succeed.</returns>
      public bool IsSiteEqual(SiteInformation compared)
      {
         // The argument must not be null, because its SitePort is read here first and a null
         // reference throws. Both sides went through the SitePort setter, so a site set to "80"
         // and one set to "" compare equal here, since both hold "".
         if (compared.SitePort != this.SitePort)
         {
            return false;
         }

         // String != is an ordinal, case-sensitive check, so "D:\Web\Site" and "d:\web\site\"
         // count as different sites, while two null paths count as equal. The name, application
         // name and every other field play no part in the result.
         if (compared.SitePhysicalPath != this.SitePhysicalPath)
         {
            return false;
         }
         // Reached only when both the port and the physical path matched.
         return true;
      }

      /// <summary>
      /// The name of the site in the config file.
      /// </summary>
      public string SiteName
      {
         get
         {
            return _siteName;
         }
         set
         {
            _siteName = value;
         }
      }

      /// <summary>
      /// A plain stored string that IsSiteEqual ignores, like SiteName above.
      /// </summary>
      public string ServerComment
      {
         get
         {
            return _serverComment;
         }
         set
         {
            _serverComment = value;
         }
      }

      /// <summary>
      /// Can be null or Valid.
      /// </summary>
      public string ApplicationName
      {
         get
         {
            return _appName;
         }
         set
         {
            _appName = value;
         }
      }

      /// <summary>
      /// Can be empty(80)
      /// </summary>
      public string SitePort
      {
         get
         {
            return _sitePort;
         }
         set
         {
            // Only the exact string "80" is rewritten. Setting "80" and then reading gives "",
            // while "8080", " 80" or "080" are kept as given and null stays null. This makes the
            // default port and an empty port look alike to IsSiteEqual and to anyone reading
            // SitePort.
            if (value == "80")
            {
               _sitePort = "";
            }
            else
            {
               _sitePort = value;
            }
         }
      }

      /// <summary>
      /// Reads and writes the _sitePath field; no other property touches that field.
      /// </summary>
      public string WebServicePath
      {
         get
         {
            return _sitePath;
         }
         set
         {
            _sitePath = value;
         }
      }

      public string SMTPServer
      {
         get
         {
            return _SMTPServer;
         }
         set
         {
            _SMTPServer = value;
         }
      }

      /// <summary>
      /// This is an int, so an unset SMTP port reads as 0 rather than null, and callers cannot tell
      /// an unset port from an explicit 0.
      /// </summary>
      public int SMTPPort
      {
         get
         {
            return _SMTPPort;
         }
         set
         {
            _SMTPPort = value;
         }
      }

      public string SMTPUsername
      {
         get
         {
            return _SMTPUsername;
         }
         set
         {
            _SMTPUsername = value;
         }
      }

      public string SMTPPassword
      {
         get
         {
            return _SMTPPassword;
         }
         set
         {
            _SMTPPassword = value;
         }
      }

      public string WebConfigSitePath 
      {
         get 
         { 
            return _WebConfigSitePath; 
         }
         set 
         { 
            _WebConfigSitePath = value; 
         }
      }

      /// <summary>
      /// This is the second of the two values IsSiteEqual compares, so changing how it is filled
      /// changes which sites count as the same.
      /// </summary>
      public string SitePhysicalPath
      {
         get
         {
            return _sitePhysPath;
         }
         set
         {
            _sitePhysPath = value;
         }
      }

      public string AssetLocation
      {
         get
         {
            return _assetLoc;
         }
         set
         {
            _assetLoc = value;
         }
      }

      public string PrivateAssetLocation
      {
         get
         {
            return _privateAssetLoc;
         }
         set
         {
            _privateAssetLoc = value;
         }
      }

      public string UploadedFilesLocation
      {
         get
         {
            return _uploadedFilesLoc;
         }
         set
         {
            _uploadedFilesLoc = value;
         }
      }

      /// <summary>
      /// The name of the publish catalog.
      /// </summary>
      public string PubCatalogName
      {
         get
         {
            return _pubCatalogName;
         }
         set
         {
            _pubCatalogName = value;
         }
      }

      /// <summary>
      /// CMS Site Version
      /// </summary>
      public string Version
      {
         get
         {
            return _version;
         }
         set
         {
            _version = value;
         }
      }

      /// <summary>
      /// Version Install Build
      /// </summary>
      public string VersionInstallBuild
      {
         get
         {
            return _versionInstallBuild;
         }
         set
         {
            _versionInstallBuild = value;
         }
      }

      /// <summary>
      /// Load Balance
      /// </summary>
      public int LoadBalanced
      {
         // Unset reads as 0, as with ESyncLoadBalanced below. Values are stored as given, with no
         // range check.
         get
         {
            return _loadbalanced;
         }
         set
         {
            _loadbalanced = value;
         }
      }

      /// <summary>
      /// esync Load Balance
      /// </summary>
      public int ESyncLoadBalanced
      {
         get
         {
            return _esyncLoadBalanced;
         }
         set
         {
            _esyncLoadBalanced = value;
         }
      }

      public string PrivCatalogName
      {
         get
         {
            return _privCatalogName;
         }
         set
         {
            _privCatalogName = value;
         }
      }

      public string CustomSearchDirs
      {
         get
         {
            return _customSearchDirs;
         }
         set
         {
            _customSearchDirs = value;
         }
      }

      public string CustomSearchExpa
      {
         get
         {
            return _customSearchExpa;
         }
         set
         {
            _customSearchExpa = value;
         }
      }

      public string ExcludeExts
      {
         get
         {
            return _excludeExts;
         }
         set
         {
            _excludeExts = value;
         }
      }

      public string AssetLibraryPath
      {
        get { return _assetLibraryPath; }
        set { _assetLibraryPath = value; }
      }

      public string WorkareaPath
      {
         get
         {
            return _workareaPath;
         }
         set
         {
            _workareaPath = value;
         }
      }

      public string UploadedImagesPath
      {
         get
         {
            return _uploadedImagesPath;
         }
         set
         {
            _uploadedImagesPath = value;
         }
      }

      public string RemoteAddress
      {
         get
         {
            return _remoteAddress;
         }
         set
         {
            _remoteAddress = value;
         }
      }

      public string UniqueId
      {
         get
         {
            return _uniqueId;
         }
         set
         {
            _uniqueId = value;
         }
      }

      /// <summary>
      /// Defaults to false until a caller sets it.
      /// </summary>
      public bool EnableSyncQueue
      {
         get
         {
            return _enableSyncQueue;
         }
         set
         {
            _enableSyncQueue = value;
         }
      }
      public string SiteId
      {
         get
         {
            return _siteId;
         }
         set
         {
            _siteId = value;
         }
      }

      /// <summary>
      /// The four cloud fields are stored as plain strings, with no parsing and no check that they
      /// are set together.
      /// </summary>
      public string CloudContainer
      {
         get
         {
            return _cloudContainer;
         }
         set
         {
            _cloudContainer = value;
         }
      }

      public string CloudStorageType
      {
         get
         {
            return _cloudStorageType;
         }
         set
         {
            _cloudStorageType = value;
         }
      }

      public string CloudAccountId
      {
         get
         {
            return _cloudAccountId;
         }
         set
         {
            _cloudAccountId = value;
         }
      }

      public string CloudAccountKey
      {
         get
         {
            return _cloudAccountKey;
         }
         set
         {
            _cloudAccountKey = value;
         }
      }

      #region Members
      /// <summary>
      /// No field has an initializer, so a new instance holds null strings, 0 for the three ints
      /// and false for the flag. _sitePort is the only field whose setter may change the value it
      /// is given.
      /// </summary>
      private string _siteName;
      private string _serverComment;
      private string _appName;
      private string _sitePort;
      private string _sitePath;
      private string _SMTPServer;
      private int _SMTPPort;
      private string _SMTPUsername;
      private string _SMTPPassword;
      private string _WebConfigSitePath;
      private string _sitePhysPath;
      private string _assetLoc;
      private string _privateAssetLoc;
      private string _uploadedFilesLoc;
      private string _pubCatalogName;
      private string _version;
      private string _versionInstallBuild;
      private int _loadbalanced;
      private int _esyncLoadBalanced;
      private string _privCatalogName;
      private string _customSearchDirs;
      private string _customSearchExpa;
      private string _excludeExts;
      private string _assetLibraryPath;
      private string _workareaPath;
      private string _uploadedImagesPath;
      private string _remoteAddress;
      private string _uniqueId;
      private bool _enableSyncQueue;
      private string _siteId;
      private string _cloudContainer;
      private string _cloudStorageType;
      private string _cloudAccountId;
      private string _cloudAccountKey;
      #endregion
   }
}
