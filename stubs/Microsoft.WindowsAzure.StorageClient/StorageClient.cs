// Stand-in for the Azure storage client 1.x (Microsoft.WindowsAzure.StorageClient.dll): the storage
// account, the blob client, containers, blobs, directories, request options and the storage
// exceptions in the 1.x form that the project's code calls. Every call hands on to the served
// WindowsAzure.Storage 9.x client; its errors come back as the 1.x StorageClientException (the
// service refused the request) or StorageServerException (the service failed or was not reached).
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.IO;
using System.Net;
using System.Text;
using Microsoft.WindowsAzure.StorageClient;
using V9 = Microsoft.WindowsAzure.Storage;
using V9Auth = Microsoft.WindowsAzure.Storage.Auth;
using V9Blob = Microsoft.WindowsAzure.Storage.Blob;
using V9Retry = Microsoft.WindowsAzure.Storage.RetryPolicies;

namespace Microsoft.WindowsAzure
{
    public abstract class StorageCredentials
    {
        public abstract string AccountName { get; }

        internal abstract V9Auth.StorageCredentials Credentials { get; }
    }

    /// <summary>An account name and its base64 key; a key that is not base64 is refused here.</summary>
    public class StorageCredentialsAccountAndKey : StorageCredentials
    {
        private readonly V9Auth.StorageCredentials _credentials;

        public StorageCredentialsAccountAndKey(string accountName, string key)
        {
            _credentials = new V9Auth.StorageCredentials(accountName, key);
        }

        internal StorageCredentialsAccountAndKey(V9Auth.StorageCredentials credentials)
        {
            _credentials = credentials;
        }

        public override string AccountName
        {
            get { return _credentials.AccountName; }
        }

        internal override V9Auth.StorageCredentials Credentials
        {
            get { return _credentials; }
        }
    }

    public class CloudStorageAccount
    {
        private readonly V9.CloudStorageAccount _account;

        public CloudStorageAccount(StorageCredentialsAccountAndKey storageCredentialsAccountAndKey, bool useHttps)
        {
            _account = new V9.CloudStorageAccount(storageCredentialsAccountAndKey.Credentials, useHttps);
        }

        private CloudStorageAccount(V9.CloudStorageAccount account)
        {
            _account = account;
        }

        /// <summary>Reads a connection string (DefaultEndpointsProtocol, AccountName, AccountKey, BlobEndpoint, UseDevelopmentStorage).</summary>
        public static CloudStorageAccount Parse(string s)
        {
            return new CloudStorageAccount(V9.CloudStorageAccount.Parse(s));
        }

        /// <summary>
        /// Reads the account from a setting of the hosting role's configuration, through the
        /// publisher the role sets; no role environment hosts this process, so none is set.
        /// </summary>
        public static CloudStorageAccount FromConfigurationSetting(string settingName)
        {
            // This stub throws on every call, whatever the setting; the 1.x class throws this only
            // while no publisher has been set through SetConfigurationSettingPublisher, and
            // otherwise reads the setting through that publisher.
            throw new InvalidOperationException("SetConfigurationSettingPublisher needs to be called before FromConfigurationSetting can be used (setting " + settingName + ").");
        }

        public StorageCredentials Credentials
        {
            get { return new StorageCredentialsAccountAndKey(_account.Credentials); }
        }

        public Uri BlobEndpoint
        {
            get { return _account.BlobEndpoint; }
        }

        internal V9.CloudStorageAccount Account
        {
            get { return _account; }
        }
    }
}

namespace Microsoft.WindowsAzure.StorageClient
{
    public static class CloudStorageAccountStorageClientExtensions
    {
        public static CloudBlobClient CreateCloudBlobClient(this CloudStorageAccount account)
        {
            return new CloudBlobClient(account.Account.CreateCloudBlobClient());
        }
    }

    public enum StorageErrorCode
    {
        None = 0,
        ServiceInternalError,
        ServiceTimeout,
        ServiceIntegrityCheckFailed,
        TransportError,
        ServiceBadResponse,
        ResourceNotFound,
        AccountNotFound,
        ContainerNotFound,
        BlobNotFound,
        AuthenticationFailure,
        AccessDenied,
        ResourceAlreadyExists,
        ContainerAlreadyExists,
        BlobAlreadyExists,
        BadRequest,
        ConditionFailed,
        BadGateway,
    }

    [Serializable]
    public class StorageException : Exception
    {
        public StorageException(StorageErrorCode errorCode, string message, HttpStatusCode statusCode, Exception innerException)
            : base(message, innerException)
        {
            ErrorCode = errorCode;
            StatusCode = statusCode;
        }

        public StorageErrorCode ErrorCode { get; private set; }
        public HttpStatusCode StatusCode { get; private set; }
    }

    /// <summary>The service refused the request (a 4xx answer).</summary>
    [Serializable]
    public class StorageClientException : StorageException
    {
        public StorageClientException(StorageErrorCode errorCode, string message, HttpStatusCode statusCode, Exception innerException)
            : base(errorCode, message, statusCode, innerException)
        {
        }
    }

    /// <summary>The service failed, or was not reached at all.</summary>
    [Serializable]
    public class StorageServerException : StorageException
    {
        public StorageServerException(StorageErrorCode errorCode, string message, HttpStatusCode statusCode, Exception innerException)
            : base(errorCode, message, statusCode, innerException)
        {
        }
    }

    /// <summary>How often and how far apart a failed request is tried again.</summary>
    public class RetryPolicy
    {
        /// <summary>
        /// In 1.x, RetryPolicy is a delegate that returns a ShouldRetry. In this stub it is a class
        /// that holds only a retry count and a backoff step, so code that builds or calls the
        /// policy as a delegate does not fit it.
        /// </summary>
        internal RetryPolicy(int retryCount, TimeSpan deltaBackoff)
        {
            RetryCount = retryCount;
            DeltaBackoff = deltaBackoff;
        }

        internal int RetryCount { get; private set; }
        internal TimeSpan DeltaBackoff { get; private set; }
    }

    public static class RetryPolicies
    {
        public static readonly int DefaultClientRetryCount = 3;
        public static readonly TimeSpan DefaultMaxBackoff = TimeSpan.FromSeconds(90);

        public static RetryPolicy RetryExponential(int retryCount, TimeSpan deltaBackoff)
        {
            return new RetryPolicy(retryCount, deltaBackoff);
        }

        public static RetryPolicy NoRetry()
        {
            return new RetryPolicy(0, TimeSpan.Zero);
        }
    }

    [Flags]
    public enum BlobListingDetails
    {
        None = 0,
        Snapshots = 1,
        Metadata = 2,
        UncommittedBlobs = 4,
        All = 7,
    }

    /// <summary>A condition the blob a request writes must meet, or the service refuses the request.</summary>
    public struct AccessCondition
    {
        private readonly V9.AccessCondition _condition;

        private AccessCondition(V9.AccessCondition condition)
        {
            _condition = condition;
        }

        /// <summary>The blob's ETag must differ from the one given; "*" means the blob must not exist.</summary>
        public static AccessCondition IfNoneMatch(string etag)
        {
            return new AccessCondition(V9.AccessCondition.GenerateIfNoneMatchCondition(etag));
        }

        internal V9.AccessCondition Condition
        {
            get { return _condition; }
        }
    }

    public class BlobRequestOptions
    {
        public RetryPolicy RetryPolicy { get; set; }
        public TimeSpan Timeout { get; set; }
        public bool UseFlatBlobListing { get; set; }
        public BlobListingDetails BlobListingDetails { get; set; }
        /// <summary>The condition on the blob written (for CopyFromBlob, the destination).</summary>
        public AccessCondition AccessCondition { get; set; }

        internal static V9Blob.BlobRequestOptions ToV9(BlobRequestOptions options)
        {
            if (options == null)
            {
                return null;
            }

            var result = new V9Blob.BlobRequestOptions();
            if (options.RetryPolicy != null)
            {
                result.RetryPolicy = options.RetryPolicy.RetryCount == 0
                    ? (V9Retry.IRetryPolicy)new V9Retry.NoRetry()
                    : new V9Retry.ExponentialRetry(options.RetryPolicy.DeltaBackoff, options.RetryPolicy.RetryCount);
            }

            if (options.Timeout > TimeSpan.Zero)
            {
                result.ServerTimeout = options.Timeout;
            }

            return result;
        }
    }

    public enum BlobContainerPublicAccessType
    {
        Off = 0,
        Container,
        Blob,
    }

    public class BlobContainerPermissions
    {
        public BlobContainerPublicAccessType PublicAccess { get; set; }
    }

    public interface IListBlobItem
    {
        Uri Uri { get; }
    }

    /// <summary>Turns the 9.x client's errors into the 1.x storage exceptions.</summary>
    internal static class Storage
    {
        internal static T Call<T>(Func<T> call)
        {
            try
            {
                return call();
            }
            catch (V9.StorageException e)
            {
                throw Translate(e);
            }
        }

        internal static void Call(Action call)
        {
            Call(() => { call(); return 0; });
        }

        private static StorageException Translate(V9.StorageException e)
        {
            var info = e.RequestInformation;
            int status = info == null ? 0 : info.HttpStatusCode;
            string code = info == null || info.ExtendedErrorInformation == null ? null : info.ExtendedErrorInformation.ErrorCode;
            StorageErrorCode errorCode;
            switch (code)
            {
                case "ContainerNotFound": errorCode = StorageErrorCode.ContainerNotFound; break;
                case "BlobNotFound": errorCode = StorageErrorCode.BlobNotFound; break;
                case "ContainerAlreadyExists": errorCode = StorageErrorCode.ContainerAlreadyExists; break;
                case "BlobAlreadyExists": errorCode = StorageErrorCode.BlobAlreadyExists; break;
                case "AuthenticationFailed": errorCode = StorageErrorCode.AuthenticationFailure; break;
                case "ConditionNotMet": errorCode = StorageErrorCode.ConditionFailed; break;
                default:
                    switch (status)
                    {
                        case 0: errorCode = StorageErrorCode.TransportError; break;
                        case 304:
                        case 412: errorCode = StorageErrorCode.ConditionFailed; break;
                        case 400: errorCode = StorageErrorCode.BadRequest; break;
                        case 403: errorCode = StorageErrorCode.AccessDenied; break;
                        case 404: errorCode = StorageErrorCode.ResourceNotFound; break;
                        case 409: errorCode = StorageErrorCode.ResourceAlreadyExists; break;
                        case 502: errorCode = StorageErrorCode.BadGateway; break;
                        default: errorCode = status >= 500 ? StorageErrorCode.ServiceInternalError : StorageErrorCode.None; break;
                    }

                    break;
            }

            if (status == 0 || status >= 500)
            {
                return new StorageServerException(errorCode, e.Message, (HttpStatusCode)status, e);
            }

            return new StorageClientException(errorCode, e.Message, (HttpStatusCode)status, e);
        }
    }

    public class CloudBlobClient
    {
        private readonly V9Blob.CloudBlobClient _client;

        internal CloudBlobClient(V9Blob.CloudBlobClient client)
        {
            _client = client;
        }

        public Uri BaseUri
        {
            get { return _client.BaseUri; }
        }

        public CloudBlobContainer GetContainerReference(string containerAddress)
        {
            return new CloudBlobContainer(_client.GetContainerReference(containerAddress));
        }

        /// <summary>A blob by its absolute address, or by "container/blob" under this client's endpoint.</summary>
        public CloudBlob GetBlobReference(string blobAddress)
        {
            string container, name;
            Split(blobAddress, out container, out name);
            return new CloudBlob(_client.GetContainerReference(container).GetBlockBlobReference(name));
        }

        /// <summary>A folder of blobs by its absolute address, or by "container/folder" under this client's endpoint.</summary>
        public CloudBlobDirectory GetBlobDirectoryReference(string blobDirectoryAddress)
        {
            string container, name;
            Split(blobDirectoryAddress, out container, out name);
            return new CloudBlobDirectory(_client.GetContainerReference(container).GetDirectoryReference(name));
        }

        private void Split(string address, out string container, out string name)
        {
            Uri uri = Uri.IsWellFormedUriString(address, UriKind.Absolute) ? new Uri(address) : new Uri(_client.BaseUri, address);
            string basePath = _client.BaseUri.AbsolutePath.TrimEnd('/') + "/";
            string path = Uri.UnescapeDataString(uri.AbsolutePath);
            if (path.StartsWith(basePath, StringComparison.Ordinal))
            {
                path = path.Substring(basePath.Length);
            }

            path = path.TrimStart('/');
            int slash = path.IndexOf('/');
            container = slash < 0 ? path : path.Substring(0, slash);
            name = slash < 0 ? string.Empty : path.Substring(slash + 1);
        }

        internal static IEnumerable<IListBlobItem> Items(IEnumerable<V9Blob.IListBlobItem> items)
        {
            foreach (var item in items)
            {
                // Items that are neither block blobs nor folders, such as page blobs, are skipped
                // here. 1.x lists a page blob as a CloudPageBlob.
                var blockBlob = item as V9Blob.CloudBlockBlob;
                var directory = item as V9Blob.CloudBlobDirectory;
                if (blockBlob != null)
                {
                    yield return new CloudBlockBlob(blockBlob);
                }
                else if (directory != null)
                {
                    yield return new CloudBlobDirectory(directory);
                }
            }
        }
    }

    public class CloudBlobContainer
    {
        private readonly V9Blob.CloudBlobContainer _container;

        internal CloudBlobContainer(V9Blob.CloudBlobContainer container)
        {
            _container = container;
        }

        public string Name
        {
            get { return _container.Name; }
        }

        public Uri Uri
        {
            get { return _container.Uri; }
        }

        public void FetchAttributes()
        {
            Storage.Call(() => _container.FetchAttributes());
        }

        public bool CreateIfNotExist()
        {
            return Storage.Call(() => _container.CreateIfNotExists());
        }

        public void Delete()
        {
            Storage.Call(() => _container.Delete());
        }

        public BlobContainerPermissions GetPermissions()
        {
            var permissions = Storage.Call(() => _container.GetPermissions());
            return new BlobContainerPermissions { PublicAccess = (BlobContainerPublicAccessType)(int)permissions.PublicAccess };
        }

        public void SetPermissions(BlobContainerPermissions permissions)
        {
            var v9 = new V9Blob.BlobContainerPermissions { PublicAccess = (V9Blob.BlobContainerPublicAccessType)(int)permissions.PublicAccess };
            Storage.Call(() => _container.SetPermissions(v9));
        }

        public CloudBlob GetBlobReference(string blobAddressUri)
        {
            // The argument is handed to the 9.x call as a blob name and is not parsed as an
            // address. 1.x also accepts an absolute blob address here and resolves it.
            return new CloudBlob(_container.GetBlockBlobReference(blobAddressUri));
        }

        public IEnumerable<IListBlobItem> ListBlobs()
        {
            return ListBlobs(new BlobRequestOptions());
        }

        /// <summary>The blobs and folders directly in the container, or with UseFlatBlobListing every blob in it.</summary>
        public IEnumerable<IListBlobItem> ListBlobs(BlobRequestOptions options)
        {
            // Only the Metadata flag is handed on, and the Snapshots and UncommittedBlobs flags
            // are dropped. A listing here therefore returns no snapshots or uncommitted blobs,
            // unlike 1.x, which includes them when those flags are set.
            var details = options.BlobListingDetails.HasFlag(BlobListingDetails.Metadata) ? V9Blob.BlobListingDetails.Metadata : V9Blob.BlobListingDetails.None;
            var items = Storage.Call(() => new List<V9Blob.IListBlobItem>(_container.ListBlobs(null, options.UseFlatBlobListing, details, BlobRequestOptions.ToV9(options))));
            return CloudBlobClient.Items(items);
        }
    }

    public class CloudBlobDirectory : IListBlobItem
    {
        private readonly V9Blob.CloudBlobDirectory _directory;

        internal CloudBlobDirectory(V9Blob.CloudBlobDirectory directory)
        {
            _directory = directory;
        }

        public Uri Uri
        {
            get { return _directory.Uri; }
        }

        public IEnumerable<IListBlobItem> ListBlobs()
        {
            var items = Storage.Call(() => new List<V9Blob.IListBlobItem>(_directory.ListBlobs()));
            return CloudBlobClient.Items(items);
        }
    }

    public class BlobProperties
    {
        private readonly V9Blob.BlobProperties _properties;

        internal BlobProperties(V9Blob.BlobProperties properties)
        {
            _properties = properties;
        }

        public string ContentType
        {
            get { return _properties.ContentType; }
            set { _properties.ContentType = value; }
        }

        public long Length
        {
            get { return _properties.Length; }
        }

        public DateTime LastModifiedUtc
        {
            get { return _properties.LastModified.HasValue ? _properties.LastModified.Value.UtcDateTime : DateTime.MinValue; }
        }

        public string ETag
        {
            get { return _properties.ETag; }
        }
    }

    /// <summary>A blob; its properties and metadata go with its next upload or SetProperties/SetMetadata call.</summary>
    public class CloudBlob : IListBlobItem
    {
        private readonly V9Blob.CloudBlockBlob _blob;
        private readonly NameValueCollection _metadata = new NameValueCollection();

        internal CloudBlob(V9Blob.CloudBlockBlob blob)
        {
            _blob = blob;
            foreach (var pair in blob.Metadata)
            {
                _metadata[pair.Key] = pair.Value;
            }
        }

        internal V9Blob.CloudBlockBlob Blob
        {
            get { return _blob; }
        }

        public Uri Uri
        {
            get { return _blob.Uri; }
        }

        public string Name
        {
            get { return _blob.Name; }
        }

        public BlobProperties Properties
        {
            get { return new BlobProperties(_blob.Properties); }
        }

        public NameValueCollection Metadata
        {
            get { return _metadata; }
        }

        public CloudBlockBlob ToBlockBlob
        {
            get { return new CloudBlockBlob(_blob, _metadata); }
        }

        public void FetchAttributes()
        {
            Storage.Call(() => _blob.FetchAttributes());
            _metadata.Clear();
            foreach (var pair in _blob.Metadata)
            {
                _metadata[pair.Key] = pair.Value;
            }
        }

        public void UploadFromStream(Stream source)
        {
            UploadFromStream(source, null);
        }

        public void UploadFromStream(Stream source, BlobRequestOptions options)
        {
            PushMetadata();
            Storage.Call(() => _blob.UploadFromStream(source, null, BlobRequestOptions.ToV9(options)));
        }

        public void UploadText(string content)
        {
            UploadText(content, Encoding.UTF8, null);
        }

        public void UploadText(string content, Encoding encoding, BlobRequestOptions options)
        {
            PushMetadata();
            Storage.Call(() => _blob.UploadText(content, encoding, null, BlobRequestOptions.ToV9(options)));
        }

        public void UploadFile(string fileName)
        {
            PushMetadata();
            Storage.Call(() => _blob.UploadFromFile(fileName));
        }

        public void UploadByteArray(byte[] content)
        {
            PushMetadata();
            Storage.Call(() => _blob.UploadFromByteArray(content, 0, content.Length));
        }

        public byte[] DownloadByteArray()
        {
            using (var stream = new MemoryStream())
            {
                DownloadToStream(stream);
                return stream.ToArray();
            }
        }

        public string DownloadText()
        {
            return Storage.Call(() => _blob.DownloadText());
        }

        public void DownloadToStream(Stream target)
        {
            Storage.Call(() => _blob.DownloadToStream(target));
        }

        /// <summary>Copies the source blob's content into this blob, and waits for the copy to end.</summary>
        public void CopyFromBlob(CloudBlob source)
        {
            CopyFromBlob(source, null);
        }

        /// <summary>As CopyFromBlob(source), with the options' access condition on this blob, the destination.</summary>
        public void CopyFromBlob(CloudBlob source, BlobRequestOptions options)
        {
            var destAccessCondition = options == null ? null : options.AccessCondition.Condition;
            Storage.Call(() => _blob.StartCopy(source.Blob, destAccessCondition: destAccessCondition, options: BlobRequestOptions.ToV9(options)));
            while (true)
            {
                Storage.Call(() => _blob.FetchAttributes());
                if (_blob.CopyState == null || _blob.CopyState.Status != V9Blob.CopyStatus.Pending)
                {
                    break;
                }

                System.Threading.Thread.Sleep(200);
            }
        }

        public void Delete()
        {
            Storage.Call(() => _blob.Delete());
        }

        public bool DeleteIfExists()
        {
            return Storage.Call(() => _blob.DeleteIfExists());
        }

        public void SetProperties()
        {
            Storage.Call(() => _blob.SetProperties());
        }

        public void SetMetadata()
        {
            PushMetadata();
            Storage.Call(() => _blob.SetMetadata());
        }

        public BlobStream OpenWrite()
        {
            PushMetadata();
            return new BlobStream(Storage.Call(() => _blob.OpenWrite()));
        }

        private void PushMetadata()
        {
            _blob.Metadata.Clear();
            foreach (string key in _metadata.Keys)
            {
                _blob.Metadata[key] = _metadata[key];
            }
        }
    }

    public class CloudBlockBlob : CloudBlob
    {
        internal CloudBlockBlob(V9Blob.CloudBlockBlob blob) : base(blob)
        {
        }

        internal CloudBlockBlob(V9Blob.CloudBlockBlob blob, NameValueCollection metadata) : base(blob)
        {
            Metadata.Add(metadata);
        }

        public void PutBlock(string blockId, Stream blockData, string contentMD5, BlobRequestOptions options)
        {
            Storage.Call(() => Blob.PutBlock(blockId, blockData, contentMD5, null, BlobRequestOptions.ToV9(options)));
        }

        public void PutBlockList(IEnumerable<string> blockList, BlobRequestOptions options)
        {
            Storage.Call(() => Blob.PutBlockList(blockList, null, BlobRequestOptions.ToV9(options)));
        }
    }

    /// <summary>Writes a blob in blocks; Commit makes what was written the blob's content.</summary>
    public class BlobStream : Stream
    {
        private readonly V9Blob.CloudBlobStream _stream;

        internal BlobStream(V9Blob.CloudBlobStream stream)
        {
            _stream = stream;
        }

        public void Commit()
        {
            Storage.Call(() => _stream.Commit());
        }

        /// <summary>
        /// This stub's stream only writes, and reading or seeking throws. The 1.x BlobStream, which
        /// 1.x also returns from OpenRead, can read and seek.
        /// </summary>
        public override bool CanRead { get { return false; } }
        public override bool CanSeek { get { return false; } }
        public override bool CanWrite { get { return true; } }
        public override long Length { get { return _stream.Length; } }

        public override long Position
        {
            get { return _stream.Position; }
            set { throw new NotSupportedException(); }
        }

        public override void Flush()
        {
            Storage.Call(() => _stream.Flush());
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            throw new NotSupportedException();
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            Storage.Call(() => _stream.Write(buffer, offset, count));
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                // Closing commits what was written, unless Commit already did.
                Storage.Call(() => _stream.Dispose());
            }

            base.Dispose(disposing);
        }
    }
}
