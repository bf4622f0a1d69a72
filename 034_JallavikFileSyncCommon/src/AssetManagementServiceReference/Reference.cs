#pragma warning disable 1591

namespace Jallavik.FileSync.Common.AssetManagementServiceReference
{
	using System;
	using System.CodeDom.Compiler;
	using System.Xml.Serialization;

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void AddMetadataTypeCompletedEventHandler(object sender, AddMetadataTypeCompletedEventArgs e);

	[Serializable]
	[XmlType(Namespace = "urn:jallavik.assetconfig")]
	[GeneratedCode("System.Xml", "4.0.30319.225")]
	public enum AssetStatus
	{
		none,
		saved,
		checkedIn,
		published,
		staged,
		pending,
		checkedOut,
		deleted,
		publishingPdf,
		publishingHtml,
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void CheckOutCompletedEventHandler(object sender, CheckOutCompletedEventArgs e);

	[Serializable]
	[GeneratedCode("System.Xml", "4.0.30319.225")]
	[XmlType(Namespace = "urn:jallavik.assetconfig")]
	public enum ConfigType
	{
		storageLocation,
		webShareDir,
		catalogName,
		catalogLoc,
		domainName,
		fileTypes,
		userName,
		versionInstalled,
		password,
		serverName,
		loadBalanced,
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void CopyMultipleCompletedEventHandler(object sender, CopyMultipleCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void CopyReplaceCompletedEventHandler(object sender, CopyReplaceCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void CreateCompletedEventHandler(object sender, CreateCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void CreateMultipleCompletedEventHandler(object sender, CreateMultipleCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void DeleteCompletedEventHandler(object sender, DeleteCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void GetAddUICompletedEventHandler(object sender, GetAddUICompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void GetAllServerIDsCompletedEventHandler(object sender, GetAllServerIDsCompletedEventArgs e);

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public delegate void GetAssetDataCompletedEventHandler(object sender, GetAssetDataCompletedEventArgs e);
}

#pragma warning restore 1591
