/*
 * Treats S3 key prefixes in one shared bucket as directories. Each public method first maps the
 * caller's path to a key with S3Helper.TryConvertS3Path and normalizes it with
 * S3Helper.ValidateDirectoryKey, then works through S3Helper.BlobClient against
 * S3Helper.BucketName. A directory is an empty marker object at its own key, which CreateDirectory
 * writes and Exists looks up by metadata. Delete and GetFiles instead list every key that shares
 * the prefix.
 */
using Amazon.S3;
using Amazon.S3.Model;
using System;
using System.Collections.Generic;
using System.IO;

namespace Jallavik.Cloud.Amazon
{
    /// <summary>
    /// Represents an easy way to handle directories in our S3 cloud storage.
    /// </summary>
    public class S3DirectoryBlob
    {
        /// <summary>
        /// Creates a directory with the specified path.
        /// </summary>
        /// <param name="path">Path</param>
        public static void CreateDirectory(String path)
        {
            // The Boolean result of the conversion is ignored; path becomes whatever the helper
            // puts in the out argument.
            S3Helper.TryConvertS3Path(path, out path);
            path = S3Helper.ValidateDirectoryKey(path);
            // Uploading an empty stream creates a zero-byte object whose key is the directory
            // itself, and this is the object Exists later finds.
            S3FileTransfer.TransferFile(S3Helper.BlobClient, new MemoryStream(), null, S3Helper.BucketName, path);
        }
        /// <summary>
        /// Verifies if a specified directory exists.
        /// </summary>
        /// <param name="path">Path</param>
        /// <returns>If exists</returns>
        public static Boolean Exists(String path)
        {
            if (String.IsNullOrEmpty(path))
                return false;
            S3Helper.TryConvertS3Path(path, out path);
            // An empty key after conversion names the bucket root, which is reported as existing
            // without any request.
            if (String.IsNullOrEmpty(path))
                return true;
            path = S3Helper.ValidateDirectoryKey(path);
            try
            {
                var request = new global::Amazon.S3.Model.GetObjectMetadataRequest() { Key = path, BucketName = S3Helper.BucketName };
                // Only whether the metadata call succeeds matters; the response is disposed at
                // once.
                using (S3Helper.BlobClient.GetObjectMetadata(request))
                {
                }
                return true;
            }
            catch (Exception)
            {
                // Any failure is reported as the directory not existing, whether it is a missing
                // key, a network error or a permission error.
                return false;
            }
        }
        /// <summary>
        /// Deletes a directory and his files and directories.
        /// </summary>
        /// <param name="path">Path</param>
        /// <param name="recursive">If recursive</param>
        public static void Delete(string path, Boolean recursive = true)
        {
            S3Helper.TryConvertS3Path(path, out path);
            path = S3Helper.ValidateDirectoryKey(path);
            // The contents are deleted first and the marker key last. A prefix listing also
            // returns the marker itself, since its key equals the prefix, so it may already be
            // gone by the time the final delete runs.
            DeleteRecursively(path, recursive);
            DeleteObjectByKey(path);
        }
        private static void DeleteObjectByKey(string key)
        {
            var request = new global::Amazon.S3.Model.DeleteObjectRequest();
            request.BucketName = S3Helper.BucketName;
            request.Key = key;
            using (var result = S3Helper.BlobClient.DeleteObject(request))
            {
            }
        }
        private static void DeleteRecursively(string directory, bool recursive)
        {
            var request = new global::Amazon.S3.Model.ListObjectsRequest();
            request.BucketName = S3Helper.BucketName;
            request.Prefix = directory;
            bool truncated;
            do
            {
                using (var response = S3Helper.BlobClient.ListObjects(request))
                {
                    foreach (global::Amazon.S3.Model.S3Object entry in response.S3Objects)
                    {
                        DeleteObjectByKey(entry.Key);
                        // Marker is moved to the last deleted key so the next page starts after
                        // it. S3 lists keys in order and returns one page per call, and the loop
                        // ends when IsTruncated is false.
                        request.Marker = entry.Key;
                    }
                    truncated = response.IsTruncated;
                }
            } while (truncated);
        }
        /// <summary>
        /// Gets the array of files in the specified directory.
        /// </summary>
        /// <param name="path">Path</param>
        /// <param name="searchPattern">Search pattern</param>
        /// <param name="searchOption">Recursive if AllDirectories</param>
        /// <returns>Files</returns>
        public static String[] GetFiles(String path, String searchPattern = "", SearchOption searchOption = SearchOption.AllDirectories)
        {
            var names = new List<string>();
            S3Helper.TryConvertS3Path(path, out path);
            var request = new global::Amazon.S3.Model.ListObjectsRequest();
            request.BucketName = S3Helper.BucketName;
            request.Prefix = S3Helper.ValidateDirectoryKey(path);
            if (searchOption == SearchOption.TopDirectoryOnly)
                request.Delimiter = "/";
            using (var response = S3Helper.BlobClient.ListObjects(request))
            {
                foreach (global::Amazon.S3.Model.S3Object entry in response.S3Objects)
                {
                    // Keys ending in "/" are directory markers, not files.
                    if (entry.Key.EndsWith("/"))
                        continue;
                    if (!BlobSearchPattern.Matches(entry.Key, searchPattern))
                        continue;
                    names.Add(entry.Key);
                }
            }
            // Keys are returned whole, including the prefix, not as names relative to path.
            return names.ToArray();
        }
    }
}
