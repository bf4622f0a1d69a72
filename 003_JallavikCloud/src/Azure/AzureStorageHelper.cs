using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Drawing2D;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Threading;
using System.Web;
using Jallavik.Cloud.Common;
using Jallavik.Cloud.Azure.ServiceManagement;
using Jallavik.FileSync.Common;
using Microsoft.WindowsAzure;
using Microsoft.WindowsAzure.StorageClient;

namespace Jallavik.Cloud.Azure
{
    /// <summary>
    /// Wraps one storage account for blob uploads, downloads and container setup; progress text
    /// goes out through RaiseFormatedMessage.
    /// </summary>
    public class AzureStorageHelper : HandleProgressChangeEvent
    {
        CloudStorageAccount _storageAccount;

        /// <summary>
        /// Static lookup that does not use this instance's storage account.
        /// </summary>
        public static CloudBlobContainer CmsContainer(string containerAddress)
        {
            return CmsContainers.Containers(containerAddress);
        }

        private string _accountName = string.Empty;
        private string _accountKey = string.Empty;

        /// <summary>
        /// story 160583, set the storage account name and storage account key to avoid fetch the account key from the windows azure service management.
        /// </summary>
        /// <param name="accountName">storage account name </param>
        /// <param name="accountKey">storage account key. this can be obtained with 'Get-AzureStorageKey' poweshell command.</param>
        public AzureStorageHelper(string accountName, string accountKey)
        {
            try
            {
                _accountName = accountName;
                _accountKey = accountKey;                
                // The true argument selects https endpoints rather than http.
                _storageAccount = new CloudStorageAccount(new StorageCredentialsAccountAndKey(_accountName, _accountKey), true);
            }
            catch (Exception exception)
            {
                // Any failure is rethrown with the original kept as the inner exception.
                throw new Exception("Unable to attach the container", exception);
            }
        }

        /// <summary>
        /// Contains StorageAccount Object.
        /// This object contains atleast three properties:
        /// 1. StorageAccountName
        /// 2. BlobEndPoint
        /// 3. StorageAccountKey
        /// </summary>
        /// <param name="storageAccount">The object of type CloudStorageAccount.</param>
        public AzureStorageHelper(CloudStorageAccount storageAccount)
        {
            try
            {
                // Only the account object is kept; the key field stays empty, so StorageKey
                // returns an empty string for this instance.
                _accountKey = "";
                _storageAccount = storageAccount;
                _accountName = _storageAccount.Credentials.AccountName;
            }
            catch (Exception exception)
            {
                throw new Exception("Unable to attach the container", exception);
            }
        }

        /// <summary>
        /// Using this constructor, the connection string can be constructed in the fly.
        /// </summary>
        /// <param name="storageConnectionString">The connection string will be in the following format.
        /// https://StorageAccountName.blob.core.windows.net/ is a string format, where the Storage Account Name can be replaced with the s tandard azure storage account name.
        /// Note: Currently the default endpooint is only supported, but it can be extended to support multiple storage if the setup exists.
        /// AccountKey is the standard account key for the given storage account.
        /// </param>
        public AzureStorageHelper(string storageConnectionString)
        {
            try
            {
                // The key field stays empty here too, so StorageKey returns an empty string.
                _accountKey = "";
                _storageAccount = CloudStorageAccount.Parse(storageConnectionString);
                _accountName = _storageAccount.Credentials.AccountName;
            }
            catch (Exception exception)
            {
                throw new Exception("Unable to attach the container", exception);
            }
        }

        public AzureStorageHelper(CloudServiceRequest serviceArgs)
        {
            try
            {
                // serviceArgs must actually be a StorageAccount; any other CloudServiceRequest
                // fails the cast and is reported as an attach error.
                _accountKey = ((StorageAccount) serviceArgs).StorageAccountKey;
                _accountName = ((StorageAccount) serviceArgs).StorageAccountID;

                // With no key supplied, the primary key is fetched through service management
                // instead.
                if (String.IsNullOrEmpty(_accountKey))
                {
                    StorageServiceManager svcManager = new StorageServiceManager(serviceArgs);
                    ServiceManagement.StorageService StorageService = svcManager.GetStorageKeys();
                    _accountKey = StorageService.StorageServiceKeys.Primary;
                }
              
                _storageAccount = new CloudStorageAccount(new StorageCredentialsAccountAndKey(_accountName, _accountKey), true);
            }
            catch (Exception exception)
            {
                // Unlike the other constructors, the cause goes into the message text and is not
                // attached as an inner exception.
                throw new Exception(String.Format("Unable to attach the container, Error:{0}", exception.ToString()));
            }
        }

        public byte[] DownloadByteArray(string containerAddress, string blobUrl)
        {
            // The whole blob is loaded into one array in memory.
            CloudBlobClient blobClient = _storageAccount.CreateCloudBlobClient();
            CloudBlobContainer container = blobClient.GetContainerReference(containerAddress);
            CloudBlob blob = container.GetBlobReference(blobUrl);
            return blob.DownloadByteArray();
        }

        /// <summary>
        /// Returns the cloud storage account object this instance uses.
        /// </summary>
        public CloudStorageAccount StorageAccount
        {
            get
            {
                // Returns the _storageAccount object, so its key and endpoints are kept.
                return _storageAccount;
            }
        }

        /// <summary>
        /// This method is similar to UploadFile. Though it takes a stream as a parameter instead of file reference.
        /// </summary>
        /// <param name="stream">Stream reference is passed which needs to be uploaded.</param>
        /// <param name="containerAddress">The Container address where the file needs to be loaded.</param>
        /// <param name="path">The file will have the extension and the container address will be prefixed automatically.</param>
        public void UploadStream(Stream stream, string containerAddress, string path)
        {
            //Create the blob client
            CloudBlobClient blobClient = _storageAccount.CreateCloudBlobClient();
            //Contains the container reference 
            CloudBlobContainer container = blobClient.GetContainerReference(containerAddress);
            //gets the blob reference
            var blob = container.GetBlobReference(path);
            // The content type comes from the path's extension and may be null when no mapping
            // exists.
            blob.Properties.ContentType = MimeType.GetMIMEType(path);
            // Rewinds so a stream the caller has just written is sent from its start, so the
            // stream must be seekable. The container is not created here and must already exist.
            stream.Position = 0;
            blob.UploadFromStream(stream);
        }


        /// <summary>
        /// Picks a block size in 100 KB steps so the file needs at most 49,999 blocks, within the
        /// service's 50,000-block limit per blob. Example: a 10 GB file (10,737,418,240 bytes)
        /// needs 104,858 blocks at 100 KB and 52,429 at 200 KB, so 300 KB is chosen with 34,953
        /// blocks.
        /// </summary>
        private static int GetBlockSize(long fileSize)
        {
            long blockSize = 1024 * 100; // 100.0 KB per block
            // fileSize / blockSize is integer division before the cast, so Floor changes nothing;
            // the +1 counts a partial last block, and counts one even when the size divides
            // evenly.
            var blockCount = (int)Math.Floor(((double)(fileSize / blockSize))) + 1;
            while (blockCount > 49999)
            {
                blockSize += 1024 * 100;
                blockCount = (int)Math.Floor(((double)(fileSize / blockSize))) + 1;
            }
            // The service rejects blocks above 4 MB; the largest step that passes is 4,000 KB
            // (4,096,000 bytes).
            if (blockSize > 1024 * 1024 * 4)
            {
                // maximum block size is 4 MB exception
                throw new ArgumentException("Blob too big to upload.");
            }
            return (int)blockSize;
        }

        /// <summary>
        /// This method differs from UploadStream, as it uploads the file in blocks on ten parallel threads.
        /// </summary>
        /// <param name="fileName">file name along with the physical path which represents the file name to be uploaded.</param>
        /// <param name="containerAddress">The Container address where the file needs to be loaded.</param>
        /// <param name="filePathPrefix">The path along with the file which needs to be uploaded.</param>
        public void ParallelUploadFile(string fileName, string containerAddress, string filePathPrefix = "")
        {
            RaiseFormatedMessage("Uploading package file[{0}] started...", fileName);
            //create the blob client
            CloudBlobClient blobClient = _storageAccount.CreateCloudBlobClient();

            //create container map reference
            CloudBlobContainer container = blobClient.GetContainerReference(containerAddress);
            //create container if not exists
            container.CreateIfNotExist();

            // Makes the prefix end in exactly one '/': trailing slashes are removed, then trailing
            // backslashes, then one '/' is added. Example: "site/docs//" becomes "site/docs/" and
            // "site\docs\" becomes "site\docs/". An empty prefix puts the blob at the container
            // root.
            if (!String.IsNullOrEmpty(filePathPrefix))
            {
                var path = filePathPrefix.TrimEnd('/');
                filePathPrefix = path.TrimEnd(@"\".ToCharArray()[0]) + @"/";
            }
            CloudBlockBlob blob = container.GetBlobReference(filePathPrefix + Path.GetFileName(fileName)).ToBlockBlob;
            // Number of worker threads started below.
            byte parallelism = 10;

            var file = new FileInfo(fileName);
            // Throws ArgumentException before any block is sent when the file would need blocks
            // above 4 MB.
            var blockSize = GetBlockSize(file.Length);
            long fileSize = file.Length;
            int bytesRead = 0;
            var q = new Queue<KeyValuePair<int, int>>();
            var blocklist = new List<string>();
            int blockNumber = 0;
            // Splits the file into full blocks plus a shorter last one; each queue entry is (block
            // number, byte count). A zero-length file yields no blocks and an empty block list.
            while (fileSize > 0)
            {
                bytesRead = (int)Math.Min(blockSize, fileSize);
                // Block ids are "BlockId" plus a seven-digit number, so every id has the same
                // length, as the service requires. The worker threads rebuild the id from the
                // block number, and it must match this one. Example: block 12 gives
                // "BlockId0000012", then base64.
                var blockIdBase64 = Convert.ToBase64String(Encoding.ASCII.GetBytes(String.Format("BlockId{0}", blockNumber.ToString("0000000"))));
                var chunk = new KeyValuePair<int, int>(blockNumber++, bytesRead);
                q.Enqueue(chunk);
                // blocklist stays in file order, which is the order PutBlockList commits, whatever
                // order the threads finish in.
                blocklist.Add(blockIdBase64);
                fileSize -= bytesRead;
            }

            //delete previous blob if exists.
            blob.DeleteIfExists();
            // Each block request and the commit retry with exponential backoff and time out after
            // 90 seconds each.
            var options = new BlobRequestOptions()
            {
                RetryPolicy = RetryPolicies.RetryExponential(RetryPolicies.DefaultClientRetryCount,
                                    RetryPolicies.DefaultMaxBackoff),
                Timeout = TimeSpan.FromSeconds(90)
            };


            // upload blocks in parallel
            List<Thread> tlist = new List<Thread>();
            // One ThreadStart is built on the first pass and shared by all threads; the lambda
            // closes over the same queue, file and blob.
            ThreadStart ts = null;
            Exception uploadError = null;
            for (int i = 0; i < parallelism; i++)
            {
                if(ts == null)
                ts = new ThreadStart(() =>
                {
                    // Each thread opens its own read-only stream, so its Seek calls do not move
                    // another thread's position.
                    try
                    {
                    using (FileStream fs = new FileStream(file.FullName, FileMode.Open, FileAccess.Read))
                    {
                        while (true)
                        {
                            KeyValuePair<int, int> nextChunk;
                            // The queue is shared by all threads. The lock gives each block to
                            // exactly one thread, and an empty queue ends that thread.
                            lock (q)
                            {
                                if (q.Count == 0) break;
                                nextChunk = q.Dequeue();
                            }
                            byte[] buffer = new byte[nextChunk.Value];
                            BinaryReader reader = new BinaryReader(fs);
                            // The offset is block number times block size; only the last block is
                            // shorter, so this holds for every block.
                            fs.Seek((long)nextChunk.Key * blockSize, SeekOrigin.Begin);
                            reader.Read(buffer, 0, nextChunk.Value);
                            using (MemoryStream ms = new MemoryStream(buffer, 0, nextChunk.Value))
                            {
                                string blockname = Convert.ToBase64String(Encoding.ASCII.GetBytes(String.Format("BlockId{0}", nextChunk.Key.ToString("0000000"))));
                                // The base64 MD5 is sent with the block so the service can check
                                // the bytes it received.
                                string contentMD5 = GetMD5HashFromStream(buffer);
                                blob.PutBlock(blockname, ms, contentMD5, options);
                            }
                        }
                    }
                    }
                    catch (Exception ex)
                    {
                        lock (q)
                        {
                            if (uploadError == null) uploadError = ex;
                        }
                    }
                });
                Thread t = new Thread(ts);
                t.Start();
                tlist.Add(t);
            }
            // Every block must be staged before the list is committed.
            foreach (var t1 in tlist)
            {
                t1.Join();
            }
            if (uploadError != null)
            {
                throw new Exception(String.Format("Uploading package file[{0}] failed", fileName), uploadError);
            }

            // commit blocks
            blob.Properties.ContentType = MimeType.GetMIMEType(fileName);
            // Commits the staged blocks as the blob content; the content type is set first so it
            // goes with this commit.
            blob.PutBlockList(blocklist, options);
            RaiseFormatedMessage("Uploading package file[{0}] ended...", fileName);
        }

        /// <summary>
        /// Returns the 16-byte MD5 of the buffer as base64, the form used for a Content-MD5 value.
        /// </summary>
        private static string GetMD5HashFromStream(byte[] data)
        {
            var md5 = new MD5CryptoServiceProvider();
            var hashBytes = md5.ComputeHash(data);
            return Convert.ToBase64String(hashBytes, 0, 16);
        }

        /// <summary>
        /// Empty for instances built from a CloudStorageAccount or a connection string.
        /// </summary>
        public string StorageKey
        {
            get
            {
                return _accountKey;
            }
        }

        /// <summary>
        /// one time method to create all the container if they doesn't exist.
        /// </summary>
        public void CreateDefaultContainerIfNotExists()
        {
            // Covers both public and private default containers; each one is created only if it is
            // missing.
            var containers = new List<string>();
            containers.AddRange(GlobalVariable.PublicContainers);
            containers.AddRange(GlobalVariable.PrivateContainers);
            containers.ExecuteInParallel<string>(CreateBlobContainer);
        }

        public void DeleteAllDefaultContainer()
        {
            var containers = new List<string>();
            containers.AddRange(GlobalVariable.PublicContainers);
            containers.AddRange(GlobalVariable.PrivateContainers);
            CloudBlobClient blobClient = _storageAccount.CreateCloudBlobClient();

            // Errors for a single container, including one that does not exist, are swallowed so
            // the other deletions still run.
            Action<string> deleteContainer = address =>
                {                     
                    try
                    {
                        //create container map reference    
                        CloudBlobContainer container = blobClient.GetContainerReference(address);
                        container.Delete();
                    }
                    catch
                    {
                        
                    }
                };

            containers.ExecuteInParallel(deleteContainer);
        }

        /// <summary>
        /// This method will use the passed storage account. 
        /// </summary>
        /// <param name="client">The client object specifies the storage account details and client configuration, unlike serialization which was previously passed.
        /// CloudStroageAccount storageAccount = CloudStroageAccount.Parse(<<Storage Connection String>>)
        /// where the connection string would be of the form :
        /// ("DefaultEndpointsProtocol=https;AccountName=StorageAccountName; AccountKey=StorageAccountKey");
        /// otherwise the time its created using the amde constructor for the personal account. OR If huge number of containerss are to be managed, then the client
        /// object must be initialized once in the constrcutor of the same class.
        /// CloudBlobClient client = storageAccount.CreateCloudBlobClient();</param>
        public static void CreateDefaultContainerIfNotExists(CloudBlobClient client)
        {
            var containers = new List<string>();
            containers.AddRange(GlobalVariable.PublicContainers);
            containers.AddRange(GlobalVariable.PrivateContainers);
            Action<string> createContainerForStorageAccount =  address =>
                {
                    CreateBlobContainer(client, address);               
                };
            containers.ExecuteInParallel(createContainerForStorageAccount);
        }

        private void CreateBlobContainer(string containerAddress)
        {
            RaiseFormatedMessage("Creating container {0} started...", containerAddress); 
             //create container map reference                    
            CloudBlobContainer container = _storageAccount.CreateCloudBlobClient().GetContainerReference(containerAddress);
            CreateBlobContainer(container, containerAddress);
            RaiseFormatedMessage("Creating container {0} ended...", containerAddress);
        }

        /// <summary>
        /// Probes with FetchAttributes and creates the container and sets its access only when it
        /// is not found, so an existing container keeps its current permissions. Other storage
        /// errors are swallowed and the container is returned as is; other exception types
        /// propagate.
        /// </summary>
        private static CloudBlobContainer CreateBlobContainer(CloudBlobContainer container, string containerAddress)
        {
            try
            {
                container.FetchAttributes();
            }
            catch (StorageClientException e)
            {
                if (e.ErrorCode == StorageErrorCode.ResourceNotFound || e.StatusCode == HttpStatusCode.NotFound)
                {
                    container.CreateIfNotExist();

                    //create https access to assets                  
                    BlobContainerPermissions containerPermissions = container.GetPermissions();
                    //public assets allow public access
                    if (GlobalVariable.PrivateContainers.Contains(containerAddress) == false)
                    {
                        // Any container not listed as private gets anonymous read and list access,
                        // including names outside both default lists.
                        containerPermissions.PublicAccess = BlobContainerPublicAccessType.Container;
                    }
                    else
                    {
                        containerPermissions.PublicAccess = BlobContainerPublicAccessType.Off;
                    }

                    container.SetPermissions(containerPermissions);
                }
            }

            return container;
        }

        public static CloudBlobContainer CreateBlobContainer(CloudBlobClient client, string containerAddress)
        {
            CloudBlobContainer container = client.GetContainerReference(containerAddress);

            return CreateBlobContainer(container, containerAddress);
        }

        public static bool TryConvertPath(string path, out string blobPath, out string containerName)
        {
            bool blobPathFound = true;
            string prefix = String.Empty;
            path = HttpUtility.UrlDecode(path);
            path = path.ToLower();
            Uri uri = new Uri(path);
            if (Contains(path, "dmdata"))
            {
                //dm data goes to a common folder due to
                //unable to find all the metadata for binding association
                containerName = "dmdata";
                // Only the last segment is kept, so dmdata blobs share one flat namespace.
                prefix += HttpUtility.UrlDecode(uri.Segments[uri.Segments.Length - 1]);
            }
            else if (Contains(path, "uploadedimages"))
            {
                containerName = "uploadedimages";
                prefix = Translate(uri.Segments, containerName, prefix);
            }
            else if (Contains(path, "uploadedfiles"))
            {
                containerName = "uploadedfiles";
                prefix = Translate(uri.Segments, containerName, prefix);
            }
            else if (Contains(path, "assetlibrary"))
            {
                containerName = "assetlibrary";
                bool foundSiteId = false;
                // Keeps the first GUID-shaped segment and every segment after it, so
                // ".../assetlibrary/{guid}/img/x.png" gives "{guid}/img/x.png". With no GUID the
                // blob name is empty.
                foreach (string segment in uri.Segments)
                {
                    if (foundSiteId || IsGuid(segment)) //Found the Guid
                    {
                        if (foundSiteId == false) foundSiteId = true;

                        prefix += HttpUtility.UrlDecode(segment);
                    }
                }
                prefix = prefix.TrimEnd('/');
            }
            else if (Contains(path, "privateassets"))
            {
                containerName = "privateassets";
                prefix = Translate(uri.Segments, containerName, prefix);
            }
            else if (Contains(path, "assets"))
            {
                containerName = "assets";
                prefix = Translate(uri.Segments, containerName, prefix);
            }
            else
            {
                // Unknown container: returns false, an empty container name and the decoded path.
                prefix = path;
                containerName = "";
                blobPathFound = false;
            }
            // Collapses doubled slashes; this also applies to the fallback path.
            path = prefix.Replace("//", "/");
            blobPath = path;
            return blobPathFound;
        }
        private static bool Contains(string path, string subkey)
        {
            // Matches subkey only as a whole segment, bounded by slashes or backslashes on both
            // sides or at the start, so "/assets/" does not match inside "/privateassets/".
            return path.Contains("\\" + subkey + "\\") || path.StartsWith(subkey + "\\") || path.StartsWith(subkey + "/") || path.Contains("/" + subkey + "/");
        }

        private static string Translate(string[] segments, string containerName, string prefix)
        {
            bool start = false;
            foreach (string segment in segments)
            {
                // Uri segments keep their trailing '/', so the container is compared as "name/".
                // Only segments after it are kept, and a later segment with the same name is
                // dropped.
                if (segment == containerName + "/")
                {
                    start = true;
                }
                else if (start)
                {
                    prefix += HttpUtility.UrlDecode(segment);
                }
            }
            return prefix.TrimEnd('/');
        }

        internal static bool IsGuid(string s)
        {
            // Segments end in '/', which Guid.TryParse would reject.
            s = s.TrimEnd('/');
            Guid result;
            return Guid.TryParse(s, out result);
        }

        public static void ProcessImage(Stream input, Stream output)
        {
            // Thumbnail: the longer side becomes 128 pixels and the other side is scaled with
            // integer division. Example: 1024x768 gives 128x96, and a square image gives 128x128.
            const int DefaultImageSize = 128;
            Bitmap source = new Bitmap(input);

            int width, height;
            if (source.Width > source.Height)
            {
                width = DefaultImageSize;
                // A side ratio above 128:1 yields 0 here, which the Bitmap constructor rejects.
                height = DefaultImageSize * source.Height / source.Width;
            }
            else
            {
                height = DefaultImageSize;
                width = DefaultImageSize * source.Width / source.Height;
            }
            Bitmap scaledImage = new Bitmap(width, height);
            using (Graphics g = Graphics.FromImage(scaledImage))
            {
                g.InterpolationMode = InterpolationMode.HighQualityBicubic;
                g.SmoothingMode = SmoothingMode.AntiAlias;
                g.PixelOffsetMode = PixelOffsetMode.HighQuality;
                g.DrawImage(source, 0, 0, width, height);
            }

            // Always written as JPEG, whatever the input format.
            scaledImage.Save(output, ImageFormat.Jpeg);
        }
    }
}
