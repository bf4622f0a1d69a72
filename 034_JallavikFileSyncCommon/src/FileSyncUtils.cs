using System;
using System.Configuration;
using System.IO;
using System.Security.AccessControl;
using System.ServiceModel;

namespace Jallavik.FileSync.Common
{
    /// <summary>Helpers of the file sync: security mode, temp copies of received files, the service binding.</summary>
    public static class FileSyncUtils
    {
        /// <summary>True when the servers authenticate through the Windows domain ("IntegratedSecurity" setting).</summary>
        public static bool IsIntegratedSecurityEnabled()
        {
            bool enabled;
            return bool.TryParse(ConfigurationManager.AppSettings["IntegratedSecurity"], out enabled) && enabled;
        }

        /// <summary>
        /// Copies a received stream into a new temp file (recorded for realFileName) and closes the
        /// stream; returns a stream over the copy, read from its start, when returnStream is set.
        /// </summary>
        public static Stream WriteToTempFile(Stream input, out string tempFilePath, bool returnStream, string realFileName)
        {
            tempFilePath = TempFileHelper.GetTempFileFullName(realFileName);
            using (FileStream output = File.Create(tempFilePath))
            {
                if (input != null)
                {
                    input.CopyTo(output);
                }
            }

            if (input != null)
            {
                input.Dispose();
            }

            return returnStream ? FileStreamCreator.Create(tempFilePath) : null;
        }

        /// <summary>
        /// The folder that holds one kind of a synced folder's working files (metadata, temp files,
        /// ...): a folder per synced path and kind under the temp folder, kept out of the synced
        /// folder itself and the same on every run; created when missing.
        /// </summary>
        public static string GetPathTypeFromFolderPath(string folderPath, ISyncProfile profile, FolderToSync folderToSync, SyncPathType pathType = SyncPathType.Metadata)
        {
            string key = (folderPath ?? string.Empty).TrimEnd('\\', '/').ToLowerInvariant();
            string folderName = folderToSync + "_" + BitConverter.ToString(
                System.Security.Cryptography.MD5.Create().ComputeHash(System.Text.Encoding.UTF8.GetBytes(key))).Replace("-", string.Empty);
            string path = Path.Combine(Path.Combine(Path.Combine(TempFileHelper.TempFilePath, "FileSync"), folderName), pathType.ToString());
            Directory.CreateDirectory(path);
            return path;
        }

        /// <summary>The replica id kept in idFilePath; a new one is written there when the file is missing or unreadable.</summary>
        public static Guid GetReplicaId(string idFilePath)
        {
            Guid replicaId;
            if (File.Exists(idFilePath) && Guid.TryParse(File.ReadAllText(idFilePath).Trim(), out replicaId))
            {
                return replicaId;
            }

            replicaId = Guid.NewGuid();
            string folder = Path.GetDirectoryName(idFilePath);
            if (!string.IsNullOrEmpty(folder))
            {
                Directory.CreateDirectory(folder);
            }

            File.WriteAllText(idFilePath, replicaId.ToString());
            return replicaId;
        }

        /// <summary>Gives a folder that a sync created the access rules of the sync root.</summary>
        public static void CopyDirectorySecurity(string directoryPath, string rootPath)
        {
            try
            {
                DirectorySecurity security = Directory.GetAccessControl(rootPath);
                security.SetAccessRuleProtection(false, true);
                Directory.SetAccessControl(directoryPath, security);
            }
            catch (Exception ex) when (ex is PlatformNotSupportedException || ex is NotImplementedException || ex is UnauthorizedAccessException)
            {
                DebugWriter.WriteLine("filesync", string.Format("Could not copy the security of {0} to {1}: {2}", rootPath, directoryPath, ex.Message));
            }
        }

        /// <summary>Gives a file that a sync wrote the access rules of the sync root.</summary>
        public static void ChangePermissions(string filePath, string rootPath)
        {
            try
            {
                DirectorySecurity rootSecurity = Directory.GetAccessControl(rootPath);
                var security = new FileSecurity();
                security.SetSecurityDescriptorBinaryForm(rootSecurity.GetSecurityDescriptorBinaryForm());
                File.SetAccessControl(filePath, security);
            }
            catch (Exception ex) when (ex is PlatformNotSupportedException || ex is NotImplementedException || ex is UnauthorizedAccessException || ex is FileNotFoundException)
            {
                DebugWriter.WriteLine("filesync", string.Format("Could not change the permissions of {0}: {1}", filePath, ex.Message));
            }
        }

        /// <summary>
        /// The machines a site's libraries are load-balanced on: the hosts of the UNC paths of its
        /// load-balance table (\\host\share\...), from the database of the given connection
        /// string name (the default database when none is named).
        /// </summary>
        public static System.Collections.Generic.List<string> GetLoadBalMachineList(string database)
        {
            var machines = new System.Collections.Generic.List<string>();
            var factory = new Microsoft.Practices.EnterpriseLibrary.Data.DatabaseProviderFactory();
            var db = string.IsNullOrEmpty(database) ? factory.CreateDefault() : factory.Create(database);
            using (var reader = db.ExecuteReader(db.GetSqlStringCommand("SELECT DISTINCT loadbalance_path FROM loadbalance_tbl")))
            {
                while (reader.Read())
                {
                    string host = GetUncHost(reader.IsDBNull(0) ? null : reader.GetString(0));
                    if (host != null && !machines.Exists(m => string.Equals(m, host, StringComparison.OrdinalIgnoreCase)))
                    {
                        machines.Add(host);
                    }
                }
            }

            return machines;
        }

        /// <summary>The host of a UNC path (\\host\share), or null for any other path.</summary>
        internal static string GetUncHost(string path)
        {
            if (string.IsNullOrEmpty(path) || !path.StartsWith(@"\\", StringComparison.Ordinal))
            {
                return null;
            }

            string rest = path.Substring(2);
            int end = rest.IndexOf('\\');
            string host = end < 0 ? rest : rest.Substring(0, end);
            return host.Length == 0 ? null : host;
        }

        /// <summary>Records that a load-balanced machine of the site's database could not be reached, and why.</summary>
        public static void UpdateLoadBalMachineStatus(string database, string server, string status)
        {
            DebugWriter.WriteLine(WriterCategories.Join(WriterCategories.LoadBalancer, WriterCategories.Warning),
                string.Format("Load-balanced machine {0} of {1}: {2}", server, database, status));
        }

        /// <summary>The binding the sync services talk over: HTTP with quotas for large messages.</summary>
        public static BasicHttpBinding GetBindingForCommunication()
        {
            var binding = new BasicHttpBinding();
            binding.MaxReceivedMessageSize = int.MaxValue;
            binding.MaxBufferSize = int.MaxValue;
            binding.ReaderQuotas.MaxArrayLength = int.MaxValue;
            binding.ReaderQuotas.MaxStringContentLength = int.MaxValue;
            binding.SendTimeout = TimeSpan.FromMinutes(30);
            binding.ReceiveTimeout = TimeSpan.FromMinutes(30);
            return binding;
        }

        /// <summary>
        /// Whether the files of the content's assets (AssetID: one id or a comma list) have
        /// arrived in the site's public or private asset folder, so that they can be published;
        /// true for a content without assets or a database without settings here.
        /// </summary>
        public static bool CheckAllCopiedFilesExists(ISiteDBCommonData siteDbCommonData, string database, ContentActionKey contentKey)
        {
            if (contentKey == null || string.IsNullOrEmpty(contentKey.AssetID))
            {
                return true;
            }
            DataConfiguration.SiteDbSettings settings = siteDbCommonData.SiteDbConfigList.Find(database);
            if (settings == null)
            {
                return true;
            }
            foreach (string assetId in contentKey.AssetID.Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries))
            {
                bool found = false;
                foreach (string folder in new[] { settings.AssetLocation, settings.PrivateAssetLocation })
                {
                    if (!string.IsNullOrEmpty(folder) && Directory.Exists(folder)
                        && Directory.GetFiles(folder, assetId.Trim() + "*", SearchOption.AllDirectories).Length > 0)
                    {
                        found = true;
                        break;
                    }
                }
                if (!found)
                {
                    return false;
                }
            }
            return true;
        }

        /// <summary>The size of the file in bytes; 0 when there is no such file.</summary>
        public static long GetFileInfo(string fileName)
        {
            FileInfo info = new FileInfo(fileName);
            return info.Exists ? info.Length : 0;
        }
    }

    /// <summary>Opens a client channel of a sync service and closes it (and its factory) again.</summary>
    public class ChannelManager<T> where T : class, IClientChannel
    {
        private ChannelFactory<T> _factory;
        private T _channel;

        public T GetChannel(string url)
        {
            return GetNonStreamedChannel(url);
        }

        public T GetNonStreamedChannel(string url)
        {
            return Open(FileSyncUtils.GetBindingForCommunication(), url);
        }

        /// <summary>A channel, not streamed, to a sync service on serverName (see GetCustomChannel).</summary>
        public T GetNonStreamedChannel(string url, string serverName)
        {
            return GetCustomChannel(url, serverName, false);
        }

        /// <summary>A channel that streams its messages (file content).</summary>
        public T GetStreamedChannel(string url)
        {
            BasicHttpBinding binding = FileSyncUtils.GetBindingForCommunication();
            binding.TransferMode = TransferMode.Streamed;
            return Open(binding, url);
        }

        /// <summary>
        /// A channel to a sync service on serverName: over HTTPS with transport security, or over
        /// plain HTTP when the url is http; streamed when asked.
        /// </summary>
        public T GetCustomChannel(string url, string serverName, bool streamed = false)
        {
            BasicHttpBinding binding = GetCustomBinding(url);
            if (streamed)
            {
                binding.TransferMode = TransferMode.Streamed;
            }

            return Open(binding, url);
        }

        /// <summary>A channel as above whose messages use the given encoding (Mtom for the non-SSL endpoints).</summary>
        public T GetCustomChannel(string url, string serverName, WSMessageEncoding messageEncoding)
        {
            BasicHttpBinding binding = GetCustomBinding(url);
            binding.MessageEncoding = messageEncoding;
            return Open(binding, url);
        }

        /// <summary>A channel as above, to the given endpoint address (its URI and identity).</summary>
        public T GetCustomChannel(string url, string serverName, EndpointAddress endpointAddress)
        {
            return Open(GetCustomBinding(url), endpointAddress);
        }

        private static BasicHttpBinding GetCustomBinding(string url)
        {
            BasicHttpBinding binding = FileSyncUtils.GetBindingForCommunication();
            if (url != null && url.StartsWith(Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase))
            {
                binding.Security.Mode = BasicHttpSecurityMode.Transport;
            }

            return binding;
        }

        public void Close()
        {
            Close(_channel);
            Close(_factory);
            _channel = null;
            _factory = null;
        }

        private T Open(BasicHttpBinding binding, string url)
        {
            return Open(binding, new EndpointAddress(url));
        }

        private T Open(BasicHttpBinding binding, EndpointAddress address)
        {
            Close();
            _factory = new ChannelFactory<T>(binding, address);
            _channel = _factory.CreateChannel();
            return _channel;
        }

        private static void Close(ICommunicationObject communicationObject)
        {
            if (communicationObject == null)
            {
                return;
            }

            try
            {
                if (communicationObject.State == CommunicationState.Faulted)
                {
                    communicationObject.Abort();
                }
                else
                {
                    communicationObject.Close();
                }
            }
            catch (Exception)
            {
                communicationObject.Abort();
            }
        }
    }
}
