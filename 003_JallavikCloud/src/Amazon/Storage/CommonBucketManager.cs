/*
 * Manages one S3 bucket per access key, named from that key, which holds shared files under
 * optional stack and site subfolders. GetCommonBucketPath builds every key from those parts, and
 * the upload and download methods pass the result to the S3Manager created in the constructor.
 * DoesExist and Create make their own S3Manager for each call and report failure as false after
 * logging it. The upload methods log failures and rethrow them.
 */
using Jallavik.Cloud.Common;
using Jallavik.FileSync.Common;
using System;
using System.IO;
using System.Text;

namespace Jallavik.Cloud.Amazon.Storage
{
    /// <summary>
    /// Summary description for CommonBucketManager
    /// </summary>
    public class CommonBucketManager : AWSAPIBase
    {
        /// <summary>
        /// Client wrapper shared by the upload and download methods, built once in the constructor
        /// from the same tokens.
        /// </summary>
        private S3Manager s3Manager;
        /// <summary>
        /// Static, so bucket creation is serialized across every instance in the process.
        /// </summary>
        private static readonly Object CREATE_BUCKET_LOCK = new Object();

        /// <summary>
        /// Lowercased because S3 bucket names cannot contain capitals; an access key "XYZ" gives
        /// "ekcbxyz".
        /// </summary>
        public string GenerateBucketName() 
		{
			return string.Format("{0}{1}", "ekcb", this.apiTokens.AccessKey).ToLower();
		}

        public CommonBucketManager(AWSAPITokens apiTokens) : base(apiTokens)
		{
			s3Manager = new S3Manager(this.apiTokens.AccessKey, this.apiTokens.SecretKey);
		}

		public bool DoesExist()
		{
			bool bucketExists = false;
			try
			{
				// This local S3Manager hides the field of the same name. Any error is logged and
				// leaves the result false.
				S3Manager s3Manager = new S3Manager(apiTokens.AccessKey, apiTokens.SecretKey);
				bucketExists = s3Manager.DoesBucketExistInCurrentAccount(GenerateBucketName());
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine("error", ex);
			}
			return bucketExists;
		}
		
		public bool Create()
		{
			bool bucketCreated = false;
			S3Manager s3Manager;

			lock (CREATE_BUCKET_LOCK)
			{
				try
				{
					s3Manager = new S3Manager(apiTokens.AccessKey, apiTokens.SecretKey);
					// If PutBucket throws, bucketCreated stays false and the error is only logged.
					s3Manager.PutBucket(GenerateBucketName());
					bucketCreated = true;
				}
				catch (Exception ex)
				{
					ConsoleWriter.WriteLine(string.Format("Unable to create Common Bucket Named {0}", GenerateBucketName()));
					ConsoleWriter.WriteLine("error", ex);
				}
			}
			return bucketCreated;
		}

		/// <summary>
		/// Each non-empty part is appended after a "/", and the leading "/" is trimmed at the end.
		/// For example, (false, "s1", "", "", "a.txt") builds "/s1/a.txt" and returns "s1/a.txt",
		/// while includeBucketName true gives "ekcbxyz/s1/a.txt".
		/// </summary>
		public string GetCommonBucketPath(bool includeBucketName = true, string StackName = "", string SiteName = "", string FolderName = "", string FileName = "")
		{
			string path = "";
			if (includeBucketName)
			{
				path = string.Format("{0}/{1}", path, GenerateBucketName());
			}

			if (!string.IsNullOrEmpty(StackName))
			{
				path = string.Format("{0}/{1}", path, StackName);
			}

			if (!string.IsNullOrEmpty(SiteName))
			{
				path = string.Format("{0}/{1}", path, SiteName);
			}

			if (!string.IsNullOrEmpty(FolderName))
			{
				path = string.Format("{0}/{1}", path, FolderName);
			}

			if (!string.IsNullOrEmpty(FileName))
			{
				path = string.Format("{0}/{1}", path, FileName);
			}

			path = path.TrimStart(new char[] { '/' });

			return path;
		}

        public void UploadFileContents(string fileName, string fileContents, string stackName = "", string siteName = "")
		{
			string remoteFilePath = GetCommonBucketPath(false, stackName, siteName, "", fileName);
			try
			{
				using (MemoryStream ms = new MemoryStream())
				{
					using (StreamWriter tw = new StreamWriter(ms))
					{
						tw.Write(fileContents);
						// Flush moves the buffered text into ms before Position is reset, so
						// PutObject reads the whole content from the start. Without it the
						// buffered text might not reach the stream. StreamWriter's default
						// encoding here is UTF-8.
						tw.Flush();
						ms.Position = 0;

						s3Manager.PutObject(GenerateBucketName(), remoteFilePath, ms, false);
					}
				}
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine("Failed to write file to common bucket. Rethrowing exception");
				throw ex;
			}
		}

		public void UploadStream(string fileName, Stream fileContents, string stackName = "", string siteName = "", bool isPublic=false)
		{
			string remoteFilePath = GetCommonBucketPath(false, stackName, siteName, "", fileName);
			try
			{
				// isPublic chooses between the public-read ACL and the bucket-owner ACL in
				// S3Manager.
				s3Manager.PutObject(GenerateBucketName(), remoteFilePath, fileContents, isPublic);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine("Failed to write file to common bucket. Rethrowing exception");
				throw ex;
			}
		}

		public void UploadLocalFile(string localFilePath, string remoteFilePath, string stackName = "", string siteName = "")
		{
			// Unlike the other uploads, this path starts with the bucket name. It is passed as the
			// bucket argument of PutObject, with the local file as its file path.
			string azureContainerPath = GetCommonBucketPath(true, stackName, siteName, "", remoteFilePath);
			try
			{
				s3Manager.PutObject(azureContainerPath, localFilePath, false);
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine("Failed to write file to common bucket. Rethrowing exception");
				throw ex;
			}
		}

        public Stream DownloadStream(string fileName, string stackName = "", string siteName = "")
        {
            // The returned stream is the live response stream, and the caller must dispose it.
            Stream s = null;
            string remoteFilePath = GetCommonBucketPath(false, stackName, siteName, "", fileName);
            s = s3Manager.GetObjectStream(GenerateBucketName(), remoteFilePath);
            return s;
        }

        public string DownloadAndRead(string fileName, string stackName = "", string siteName = "")
		{
			string fileContents = "";

			string remoteFilePath = GetCommonBucketPath(false, stackName, siteName, "", fileName);

			try
			{
				using (Stream stream = s3Manager.GetObjectStream(GenerateBucketName(), remoteFilePath))
				{
					using (StreamReader sr = new StreamReader(stream, Encoding.UTF8))
					{
						// Content is decoded as UTF-8. Any failure, such as a missing key, yields
						// an empty string after logging.
						fileContents = sr.ReadToEnd();
					}
				}
			}
			catch (Exception ex)
			{
				ConsoleWriter.WriteLine(ex);
				fileContents = "";
			}
			return fileContents;
		}

		public void DownloadAndSaveFolder(string sourceFolderName, string targetFolderPath, string stackName = "", string siteName = "")
		{
			string folderPath = GetCommonBucketPath(false, stackName, siteName, sourceFolderName, "");
			// S3Manager.ListObjects sets S3Objects to null when nothing matches, so the null check
			// is needed and not just the count.
			S3ObjectResponse results = s3Manager.ListObjects(GenerateBucketName(), folderPath);
			if (results.S3Objects != null && results.S3Objects.Count > 0)
			{
				foreach (var s3object in results.S3Objects)
				{
					//Extract file name
					string fileName = s3object.Key;
					Stream fileContent = s3Manager.GetObjectStream(s3object.BucketName, s3object.Key);
					if (fileName.Contains("/"))
					{
						// Only the part after the last "/" is kept, so "s1/cfg/a.txt" is saved as
						// "a.txt" directly in targetFolderPath and subfolder structure is
						// flattened.
						fileName = s3object.Key.Substring(s3object.Key.LastIndexOf("/") + 1);
					}
					// Create truncates an existing file, so no bytes of a longer old file remain.
					using (Stream output = System.IO.File.Create(targetFolderPath + "\\" + fileName))
					{
						byte[] buffer = new byte[8192];

						int bytesRead;
						while ((bytesRead = fileContent.Read(buffer, 0, buffer.Length)) > 0)
						{
							output.Write(buffer, 0, bytesRead);
						}
					}
				}
			}
			else
			{
				ConsoleWriter.WriteLine("");
			}
		}
    }
}
