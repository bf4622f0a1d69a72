/*
 * Offers file-style operations that pick their backend from the path. When TryConvertPath
 * recognises the path as a container reference, the operation runs on a blob in that container,
 * with the converted path as the blob name. Otherwise WriteAllText, UploadFile, Copy, Move and
 * Delete throw. Exists, DownloadStream, GetObjectProperties, DownloadByteArray, UploadStream and
 * Length hand the path to Jallavik.Storage.StorageHelper instead. CreateThumbnail reads its source
 * through DownloadByteArray and reports any failure as false.
 */
using Jallavik.Cloud.Azure;
using Jallavik.Storage;
using Microsoft.WindowsAzure.StorageClient;
using System;
using System.IO;
using System.Text;

namespace Jallavik.Cloud.Azure.Blob {
	public class FileBlob {

		public static void WriteAllText(String contents, String path) {

			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				blob.UploadText(contents);
				return;
			}

			// path here holds whatever TryConvertPath wrote to its out parameter, which need not
			// be the caller's original string.
			throw new Exception("Unknown path reference detected:" + path);
		}

		public static void WriteAllText(String contents, String path,  Encoding encoding) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				// Default request options are passed only so the overload that takes an explicit
				// encoding can be used.
				BlobRequestOptions options = new BlobRequestOptions();
				blob.UploadText(contents, encoding, options);
				return;
			}

			throw new Exception("Unknown path reference detected:" + path);
		}

		public static void UploadFile(String sourceFileName, string destFileName) {

			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(destFileName, out destFileName, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(destFileName);
				blob.UploadFile(sourceFileName);
				return;
			}
			throw new Exception("Unknown path reference detected:" + destFileName);
		}

		/// <summary>
		/// Only the destination's conversion decides between copying and throwing; the source is
		/// converted on the following line without its result being checked.
		/// </summary>
		public static void Copy(String sourceFileName, String destFileName, Boolean overwrite) {
			string sourceContainerAddress;
			string destContainerAddress;
			if (AzureStorageHelper.TryConvertPath(destFileName, out destFileName, out destContainerAddress)) {
				AzureStorageHelper.TryConvertPath(sourceFileName, out sourceFileName, out sourceContainerAddress);
				CloudBlob sourceBlob = AzureStorageHelper.CmsContainer(sourceContainerAddress).GetBlobReference(sourceFileName);
				CloudBlob destBlob = AzureStorageHelper.CmsContainer(destContainerAddress).GetBlobReference(destFileName);
				BlobRequestOptions options = new BlobRequestOptions();
				if (!overwrite) {
					// IfNoneMatch("*") makes the copy succeed only when no destination blob exists
					// yet, so overwrite = false never replaces an existing blob.
					options.AccessCondition = AccessCondition.IfNoneMatch("*");
				}
				destBlob.CopyFromBlob(sourceBlob, options);
				return;
			}
			throw new Exception("Unknown path reference detected:" + destFileName);
		}

		/// <summary>
		/// Copies then deletes. If the copy throws, the source stays in place. The copy carries no
		/// access condition, so an existing destination is replaced.
		/// </summary>
		public static void Move(String sourceFileName, String destFileName) {
			string sourceContainerAddress;
			string destContainerAddress;
			if (AzureStorageHelper.TryConvertPath(destFileName, out destFileName, out destContainerAddress)) {
				AzureStorageHelper.TryConvertPath(sourceFileName, out sourceFileName, out sourceContainerAddress);
				CloudBlob sourceBlob = AzureStorageHelper.CmsContainer(sourceContainerAddress).GetBlobReference(sourceFileName);
				CloudBlob destBlob = AzureStorageHelper.CmsContainer(destContainerAddress).GetBlobReference(destFileName);
				destBlob.CopyFromBlob(sourceBlob);
				sourceBlob.DeleteIfExists();
				return;
			}
			throw new Exception("Unknown path reference detected:" + destFileName);
		}

		public static void Delete(String path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				blob.DeleteIfExists();
				return;
			}
			throw new Exception("Unknown path reference detected:" + path);

		}

		public static bool Exists(string path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				try {
					blob.FetchAttributes();
					return true;
				} catch (StorageClientException) {
					return false;
				}
			}
			// The fallback receives the value TryConvertPath left in path, not necessarily the
			// caller's original string.
			return Jallavik.Storage.StorageHelper.Exists(path);
		}

		public static Stream DownloadStream(String path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				// The whole blob is buffered in memory. The position is reset to 0 so the caller
				// reads from the start rather than from the end.
				Stream blobStream = new MemoryStream();
				blob.DownloadToStream(blobStream);
				blobStream.Position = 0;
				return blobStream;
			}
			return Jallavik.Storage.StorageHelper.DownloadStream(path);
		}


		public static ObjectProperties GetObjectProperties(String path) {
			ObjectProperties properties = null;
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);

				try {
					blob.FetchAttributes();
				} catch (Exception) { }
				BlobProperties blobProperties = blob.Properties;
				if (blobProperties != null) {
					properties = new ObjectProperties();
					properties.Length = blobProperties.Length;
					properties.LastWriteTime = blobProperties.LastModifiedUtc;
				}
			} else {
				properties = Jallavik.Storage.StorageHelper.GetObjectProperties(path);
			}
			return properties;
		}

		public static byte[] DownloadByteArray(string path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				return blob.DownloadByteArray();
			}
			return Jallavik.Storage.StorageHelper.DownloadByteArray(path);
		}


		public static void UploadStream(Stream stream, string path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				// The content type is taken from the path through MimeType. The stream is rewound
				// so data the caller has already read is still uploaded in full, which needs a
				// seekable stream.
				blob.Properties.ContentType = MimeType.GetMIMEType(path);
				stream.Position = 0;
				blob.UploadFromStream(stream);
				return;
			}
			Jallavik.Storage.StorageHelper.UploadStream(stream, path);
		}

		public static bool CreateThumbnail(String sourceFileName, String destFileName, Int32 width, Int32 height) {
			try {
				string containerAddress;
				AzureStorageHelper.TryConvertPath(destFileName, out destFileName, out containerAddress);
				var blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(destFileName);
				// The source goes through DownloadByteArray, so it may come from a blob or from
				// StorageHelper, depending on its path.
				using (MemoryStream imageStream = new MemoryStream(DownloadByteArray(sourceFileName))) {
					using (BlobStream destStream = blob.OpenWrite()) {
						AzureStorageHelper.ProcessImage(imageStream, destStream);
						// The write is committed before the content type is set, because
						// SetProperties acts on the committed blob.
						destStream.Commit();
						blob.Properties.ContentType = MimeType.GetMIMEType(destFileName);
						blob.SetProperties();

					}
				}
				return true;
			} catch {
				return false;
			}
		}


		public static long Length(String path) {
			string containerAddress;
			if (AzureStorageHelper.TryConvertPath(path, out path, out containerAddress)) {
				CloudBlob blob = AzureStorageHelper.CmsContainer(containerAddress).GetBlobReference(path);
				try {
					blob.FetchAttributes();
				} catch (Exception) { }
				BlobProperties blobProperties = blob.Properties;
				// A failed fetch is swallowed here as well, so the length returned is whatever the
				// unfetched properties hold.
				return blobProperties.Length;
			}
			return Jallavik.Storage.StorageHelper.Length(path);
		}
	}
}
