/*
 * Collects the paths for one site: the asset library, public and private assets, the site and web
 * site paths, uploaded files and images, and the work area. Every field starts as string.Empty, so
 * an unset path reads as empty text, never null. Remote_SiteData extends it with an address, and
 * SyncSitesData holds one of each for a sync pairing. The class does not join, normalise or check
 * any of the paths.
 */
using System;
using System.Xml.Serialization;
using Jallavik.Cms;
using Jallavik.Cms.Common;
namespace Jallavik.Cms
{

    [Serializable()]
    public class SiteData
    {
        private string m_AssetLibraryPath = string.Empty;
        private string m_AssetsPath = string.Empty;
        private string m_PrivateAssetsPath = string.Empty;
        /// <summary>
        /// SitePath and WebSitePath are kept as separate values; setting one does not update the
        /// other.
        /// </summary>
        private string m_SitePath = string.Empty;
        private string m_WebSitePath = string.Empty;
        /// <summary>
        /// The uploaded files and uploaded images paths are likewise independent of AssetsPath and
        /// of each other.
        /// </summary>
        private string m_UploadedFilesPath = string.Empty;
        private string m_UploadedImagesPath = string.Empty;
        private string m_WorkareaPath = string.Empty;

        public string AssetLibraryPath
        {
            get
            {
                return this.m_AssetLibraryPath;
            }
            set
            {
                this.m_AssetLibraryPath = value;
            }
        }

        public string AssetsPath
        {
            get
            {
                return this.m_AssetsPath;
            }
            set
            {
                this.m_AssetsPath = value;
            }
        }

        public string PrivateAssetsPath
        {
            get
            {
                return this.m_PrivateAssetsPath;
            }
            set
            {
                this.m_PrivateAssetsPath = value;
            }
        }

        public string SitePath
        {
            get
            {
                return this.m_SitePath;
            }
            set
            {
                this.m_SitePath = value;
            }
        }

        public string WebSitePath
        {
            get
            {
                return this.m_WebSitePath;
            }
            set
            {
                this.m_WebSitePath = value;
            }
        }

        public string UploadedFilesPath
        {
            get
            {
                return this.m_UploadedFilesPath;
            }
            set
            {
                this.m_UploadedFilesPath = value;
            }
        }

        public string UploadedImagesPath
        {
            get
            {
                return this.m_UploadedImagesPath;
            }
            set
            {
                this.m_UploadedImagesPath = value;
            }
        }

        public string WorkareaPath
        {
            get
            {
                return this.m_WorkareaPath;
            }
            set
            {
                this.m_WorkareaPath = value;
            }
        }


    }
}
