/*
 * Holds the string settings that describe a remote site as a serializable data contract: its
 * connection, catalogs, several file system paths, address, name and version. Every property is a
 * plain auto-property marked as a data member, so all fourteen are written and read by data
 * contract serialization.
 */
using System;
using System.Runtime.Serialization;
namespace Jallavik.FileSync.Common
{
	[Serializable]
	[DataContract]
	public class RemoteSiteConfigurationData
	{
		[DataMember]
		public string ConnectionInfo
		{
			get;
			set;
		}

		[DataMember]
		public string AssetsPath
		{
			get;
			set;
		}

		[DataMember]
		public string WorkareaPath
		{
			get;
			set;
		}

		[DataMember]
		public string SitePath
		{
			get;
			set;
		}

		[DataMember]
		public string UploadedFilesPath
		{
			get;
			set;
		}

		[DataMember]
		public string UploadedImagesPath
		{
			get;
			set;
		}

		[DataMember]
		public string SiteName
		{
			get;
			set;
		}

		[DataMember]
		public string PrivateAssetsPath
		{
			get;
			set;
		}

		[DataMember]
		public string AssetLibraryPath
		{
			get;
			set;
		}

		[DataMember]
		public string PrivateCatalog
		{
			get;
			set;
		}

		[DataMember]
		public string PublishCatalog
		{
			get;
			set;
		}

		[DataMember]
		public string RemoteAddress
		{
			get;
			set;
		}

		[DataMember]
		public string RemoteWebSitePath
		{
			get;
			set;
		}

		[DataMember]
		public string Version
		{
			get;
			set;
		}
	}
}
