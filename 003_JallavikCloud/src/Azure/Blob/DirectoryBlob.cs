/*
 * Gives a folder view over Azure blob storage, whose blob names have no real folders. Each public
 * method first splits the incoming path with AzureStorageHelper.TryConvertPath into a container
 * address and a path relative to that container. It then works either on the container from
 * AzureStorageHelper.CmsContainer or on an absolute URI built from the blob endpoint of
 * CmsContainers.StorageAccount. A folder is marked by an empty blob at its own path. Deleting and
 * listing walk the one-level listing of a CloudBlobDirectory and recurse into sub-directories.
 */
using Jallavik.Cloud.Azure;
using System;
using System.Collections.Generic;
using System.IO;
using Microsoft.WindowsAzure.StorageClient;

namespace Jallavik.Cloud.Azure.Blob
{
	public class DirectoryBlob
	{
		/// <summary>
		/// Create folder references
		/// </summary>
		/// <param name="path"></param>
		public static void CreateDirectory(String path)
		{
			string containerAddress;
			// The out parameter overwrites path, so from here on it holds only the part inside the
			// container.
			AzureStorageHelper.TryConvertPath(path, out path, out containerAddress);
			CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
			// Uploading an empty MemoryStream creates a zero-length blob at the folder path, which
			// Exists can then find.
			blob.UploadFromStream(new MemoryStream());
		}
		public static bool Exists(string path) {
			// A null or empty path returns false before any conversion or storage call.
			if (String.IsNullOrEmpty(path)) return false;
			string containerAddress;
			AzureStorageHelper.TryConvertPath(path, out path, out containerAddress);

			/* if path is empty then the user is querying whether the container exists */
			if (String.IsNullOrEmpty(path) && AzureStorageHelper.CmsContainer(containerAddress) != null) {
				return true;
			}
			CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
			try {
				// FetchAttributes throws StorageClientException when the blob cannot be read, for
				// example when it is absent, and any such error gives false.
				blob.FetchAttributes();
				return true;
			} catch (StorageClientException) {
				return false;
			}
		}

		/// <summary>
		/// Delete a folder reference
		/// </summary>
		/// <param name="path"></param>
		public static void Delete(String path, bool recursive = true) {
			string containerAddress;
			AzureStorageHelper.TryConvertPath(path, out path, out containerAddress);
			//delete every thing inside this folder
			DeleteRecursively(CmsContainers.StorageAccount.BlobEndpoint.ToString() + containerAddress + "/" + path, recursive);
			CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
			blob.DeleteIfExists();
		}
		/// <summary>
		/// Lists one level of the directory. Block blobs are deleted by URI. A sub-directory, only
		/// when recursive is true, first has any marker blob at its own URI deleted and is then
		/// walked in turn. With recursive false, only the block blobs directly inside are removed.
		/// </summary>
		private static void DeleteRecursively(string directory, bool recursive) {
			CloudBlobDirectory dir = CmsContainers.StorageAccount.CreateCloudBlobClient().GetBlobDirectoryReference(directory);
			var items = dir.ListBlobs();
			foreach (var listBlobItem in items) {
				// The exact type comparison matches only CloudBlockBlob, so other blob kinds in
				// the listing are left untouched.
				if (listBlobItem.GetType() == typeof(CloudBlockBlob)) {
					CmsContainers.StorageAccount.CreateCloudBlobClient().GetBlobReference(listBlobItem.Uri.AbsoluteUri).DeleteIfExists();
				} else if (listBlobItem.GetType() == typeof(CloudBlobDirectory)) {
					if (recursive)
					{
						CmsContainers.StorageAccount.CreateCloudBlobClient().GetBlobReference(listBlobItem.Uri.AbsoluteUri).DeleteIfExists();
						DeleteRecursively(listBlobItem.Uri.AbsoluteUri, recursive);
                    }
				}
			}
		}

		/// <summary>
		/// Return all blob in a given path
		/// </summary>
		/// <param name="path"></param>
		/// <param name="searchPattern"></param>
		/// <param name="searchOption"></param>
		/// <returns></returns>
		public static string[] GetFiles(String path, string searchPattern = "", SearchOption searchOption = SearchOption.AllDirectories) {
			List<string> blob = new List<string>();
			string containerAddress;
			AzureStorageHelper.TryConvertPath(path, out path, out containerAddress);
			// Builds the same absolute URI form as Delete, so the listing starts at the requested
			// folder inside its container.
			string containerAbsoluteBasePath = CmsContainers.StorageAccount.BlobEndpoint.ToString() + containerAddress + "/" + path;
			CloudBlobDirectory dir = CmsContainers.StorageAccount.CreateCloudBlobClient().GetBlobDirectoryReference(containerAbsoluteBasePath);
			AddFiles(dir, searchPattern, searchOption, blob);
			// Entries are absolute blob URIs, not container-relative paths.
			return blob.ToArray();
		}
		/// <summary>
		/// Adds the block blobs in the folder whose names match searchPattern, as absolute URIs;
		/// with AllDirectories the folders below it are searched too.
		/// </summary>
		private static void AddFiles(CloudBlobDirectory dir, string searchPattern, SearchOption searchOption, List<string> blob) {
			foreach (var listBlobItem in dir.ListBlobs()) {
				if (listBlobItem.GetType() == typeof(CloudBlockBlob)) {
					// The pattern is tested against the blob's Name, not against its URI.
					if (BlobSearchPattern.Matches(((CloudBlockBlob)listBlobItem).Name, searchPattern)) {
						blob.Add(listBlobItem.Uri.AbsoluteUri);
					}
				} else if (listBlobItem.GetType() == typeof(CloudBlobDirectory) && searchOption == SearchOption.AllDirectories) {
					AddFiles((CloudBlobDirectory)listBlobItem, searchPattern, searchOption, blob);
				}
			}
		}
	}
}
