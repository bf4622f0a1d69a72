/*
 * Uploads one build file to S3. S3PathGenerator supplies the bucket and the key, the build
 * configuration picks the canned ACL, and a lazily created S3 client sends a single PutObject
 * request using the tokens given at construction.
 */
namespace Jallavik.Cloud.Amazon.BuildProcess
{
	using global::Amazon;
	using global::Amazon.S3;
	using global::Amazon.S3.Model;
	using Jallavik.Cloud.Common.Amazon.BuildProcess;

	public class BuildDeployer
	{
		private AmazonS3 _s3Client;

		private Jallavik.Cloud.Common.AWSAPITokens _accountCredentials { get; set; }

		private BuildDeployer() 
		{
			_accountCredentials = new Common.AWSAPITokens();
		}

		public BuildDeployer(Jallavik.Cloud.Common.AWSAPITokens accountCredentials)
		{
			_accountCredentials = accountCredentials;
		}

		private AmazonS3 S3Client
		{
			get
			{
				if (null == _s3Client)
				{
					// Created once on first use with the stored access and secret keys, then
					// reused by every Deploy call.
					_s3Client = AWSClientFactory.CreateAmazonS3Client(_accountCredentials.AccessKey, _accountCredentials.SecretKey);
				}

				return _s3Client;
			}
		}

		public void Deploy(BuildOptions build)
		{
			S3PathGenerator PathGenerator = new S3PathGenerator();

			string BucketName = PathGenerator.GenerateBuildBucketName(build.buildConfiguration);
			// For example, build number "B12" and local file "C:\Out\Setup.exe" give the key
			// "release/b12/setup.exe".
			string Key = PathGenerator.GenerateBuildFolderFilePath(build);
			S3CannedACL BucketPermissions = S3CannedACL.BucketOwnerFullControl;

			// STAGING uploads are publicly readable and QA uploads are readable by any
			// authenticated AWS user. Every other configuration keeps the
			// bucket-owner-full-control default.
			switch (build.buildConfiguration)
			{
				case BuildConfiguration.STAGING:
					BucketPermissions = S3CannedACL.PublicRead;
					break;

				case BuildConfiguration.QA:
					BucketPermissions = S3CannedACL.AuthenticatedRead;
					break;
			}

			var request = new PutObjectRequest();

			request.WithBucketName(BucketName)
						.WithFilePath(build.localLocation)
						.WithKey(Key)
						.WithCannedACL(BucketPermissions)
						.WithTimeout(-1);

			S3Client.PutObject(request);
		}
	}
}
