/*
 * Holds one site's connection, endpoint and path settings. Connection builds a ConnectionInfo from
 * ConnectionString on demand and caches it.
 */
namespace Jallavik.Cms.Sync.Client
{
    using System;

    public class SiteConfiguration
    {
        private ConnectionInfo _connectionInfo;
        public ConnectionInfo Connection
        {
            get
            {
                // When ConnectionString is null, the field is returned as it stands: null, or the
                // value cached from an earlier string.
                if (ConnectionString != null)
                {
                    // The comparison ignores case. A cache built from "Server=A" is reused for
                    // "server=a" but rebuilt for "Server=B".
                    if (_connectionInfo == null ||
                        _connectionInfo.ConnectionString.ToLower() != ConnectionString.ToLower())
                    {
                        _connectionInfo = new ConnectionInfo(ConnectionString);
                    }
                }
                return _connectionInfo;
            }
        }
        public string ConnectionString { get; set; }
        public string ServiceEndpoint { get; set; }
        public string AssetLibraryPath { get; set; }
        public string AssetsPath { get; set; }
        public string PrivateAssetsPath { get; set; }
        public string SitePath { get; set; }
        public string UploadedFilesPath { get; set; }
        public string UploadedImagesPath { get; set; }
        public string WorkareaPath { get; set; }
        public string Address { get; set; }
        public string SiteUrl { get; set; }
        public string SiteAddress { get; set; }
    }
}
