using System;
using System.Collections.Generic;
using Jallavik.FileSync.Common;

namespace Jallavik.Cms.Sync.Client
{
    /// <summary>
    /// MultiSiteConfiguration contains information for sync of a folder as its own site in a tiered multisite implementation
    /// </summary>
    public class MultiSiteConfiguration
    {
        List<long> _commonFolderIDs;

        /// <summary>
        /// Constructor for MultiSiteConfiguration
        /// </summary>
        /// <param name="multiSiteFolderId"></param>
        public MultiSiteConfiguration(long multiSiteFolderId)
        {
            FolderId = multiSiteFolderId;

            if (multiSiteFolderId > 0)
            {
				// The folder path and name are looked up through the data provider when the object
				// is built, so the constructor depends on the provider being available.
				ISyncDataProvider providerInfo = DataProviderFactory.Create();
                IsMultiSite = true;
                FolderPath = providerInfo.GetFolderPathForID(multiSiteFolderId);
                SiteName = providerInfo.GetFolderName(multiSiteFolderId);
            }
            else
            {
                IsMultiSite = false;
                FolderPath = String.Empty;
            }
        }

        /// <summary>
        /// If this instance is for a multi site, this propery is true
        /// </summary>
        public bool IsMultiSite
        {
            get;
            private set;
        }

        /// <summary>
        /// FolderId property. Must be set on the constructor
        /// </summary>
        public long FolderId
        {
            get;
            private set;
        }

        /// <summary>
        /// SiteName. Must be set on the constructor;
        /// </summary>
        public string SiteName
        {
            get;
            private set;
        }

        /// <summary>
        /// Folder Path
        /// </summary>
        public string FolderPath
        {
            get;
            private set;
        }

        /// <summary>
        /// A list of the folders paths that will also be synced as part of this multi site configuration
        /// </summary>
        public List<string> CommonFolderPaths
        {
            get;
            set;
        }

        /// <summary>
        /// A list of the folders IDs that will also be synced as part of this multi site configuration
        /// </summary>
        public List<long> CommonFolderIds
        {
            get
            {
                return _commonFolderIDs;
            }
            // Setting the ids rebuilds CommonFolderPaths from them. Ids whose path comes back null
            // or empty are left out, so the two lists can differ in length. Setting null clears
            // both lists.
            set
            {
                _commonFolderIDs = value;
                if (value != null)
                {
                    ISyncDataProvider providerInfo = DataProviderFactory.Create();
                    CommonFolderPaths = new List<string>();
                    string commonFolderPath;
                    foreach (long commonFolderId in value)
                    {
                        commonFolderPath = providerInfo.GetFolderPathForID(commonFolderId);
                        if (!String.IsNullOrEmpty(commonFolderPath))
                        {
                            CommonFolderPaths.Add(commonFolderPath);
                        }
                    }
                }
                else
                {
                    CommonFolderPaths = null;
                }
            }
        }

    }
}
