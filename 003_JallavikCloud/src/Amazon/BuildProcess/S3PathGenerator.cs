namespace Jallavik.Cloud.Amazon.BuildProcess
{
	using System;
	using Jallavik.Cloud.Common.Amazon.BuildProcess;

	public class S3PathGenerator
	{
		private const string BASE_INSTALLER_AWS_BUCKET_NAME = "EKTRONAWSINSTALLER";

		#region Public Methods
		public string GenerateBuildBucketName(BuildConfiguration config)
		{
			// Checking in case we ever change from having one single bucket for all objects to more than one bucket
			return BASE_INSTALLER_AWS_BUCKET_NAME;
		}	// End of the GenerateBuildBucketName method

		public string GenerateBuildFolderFilePath(BuildOptions build)
		{
			string buildFolderFilePath = "";
			// Both folder and file name are lower-cased, so keys differ from the local casing.
			string buildFolder = build.buildNumber.ToLower();
			// Backslashes become forward slashes so Windows paths split the same way as URL-style
			// paths.
			string buildFileName = build.localLocation.ToLower().Replace(@"\", @"/");

			if (buildFileName.Contains(@"/"))
			{
				int cutPos = buildFileName.LastIndexOf(@"/");
				// Keeps only the text after the last slash; a path ending in a slash leaves an
				// empty file name.
				buildFileName = buildFileName.Substring(cutPos + 1);
				buildFileName = buildFileName.Replace(@"//", @"/");
			}

			buildFolderFilePath = string.Format(@"release/{0}/{1}", buildFolder, buildFileName);

			return buildFolderFilePath;
		}	//End of the GenerateBuildFolderFilePath method

		#endregion

	}
}
