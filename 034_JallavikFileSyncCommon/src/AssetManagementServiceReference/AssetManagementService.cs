#pragma warning disable 1591

namespace Jallavik.FileSync.Common.AssetManagementServiceReference
{
	using System;
	using System.CodeDom.Compiler;
	using System.ComponentModel;
	using System.Diagnostics;
	using System.Web.Services;
	using System.Web.Services.Protocols;
	using System.Xml.Serialization;

	/// <summary>
	/// The client of the CMS asset management web service (assetmanagement.asmx), completing the
	/// web reference with the operation the sync code calls.
	/// </summary>
	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	[DebuggerStepThrough]
	[DesignerCategory("code")]
	[WebServiceBinding(Name = "AssetManagementServiceSoap", Namespace = "urn:jallavik.assetconfig")]
	public partial class AssetManagementService : SoapHttpClientProtocol
	{
		public AssetManagementService()
		{
			this.Url = global::Jallavik.FileSync.Common.Properties.Settings.Default.Jallavik_FileSync_Common_AssetManagementServiceReference_AssetManagementService;
		}

		/// <summary>The storage locations of the site the service runs in.</summary>
		[SoapDocumentMethod("urn:jallavik.assetconfig/GetDataForCurrentSite", RequestNamespace = "urn:jallavik.assetconfig", ResponseNamespace = "urn:jallavik.assetconfig", Use = System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle = SoapParameterStyle.Wrapped)]
		public SiteData GetDataForCurrentSite()
		{
			object[] results = this.Invoke("GetDataForCurrentSite", new object[0]);
			return ((SiteData)(results[0]));
		}
	}

	/// <summary>The storage locations of a site.</summary>
	[Serializable]
	[GeneratedCode("System.Xml", "4.0.30319.225")]
	[XmlType(Namespace = "urn:jallavik.assetconfig")]
	public partial class SiteData
	{
		public string AssetsPath { get; set; }

		public string PrivateAssetsPath { get; set; }

		public string UploadedFilesPath { get; set; }

		public string UploadedImagesPath { get; set; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class AddMetadataTypeCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal AddMetadataTypeCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class CheckOutCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal CheckOutCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class CopyMultipleCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal CopyMultipleCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class CopyReplaceCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal CopyReplaceCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class CreateCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal CreateCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class CreateMultipleCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal CreateMultipleCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class DeleteCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal DeleteCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class GetAddUICompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal GetAddUICompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class GetAllServerIDsCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal GetAllServerIDsCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}

	[GeneratedCode("System.Web.Services", "4.0.30319.1")]
	public partial class GetAssetDataCompletedEventArgs : AsyncCompletedEventArgs
	{
		private object[] results;

		internal GetAssetDataCompletedEventArgs(object[] results, Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState) { this.results = results; }
	}
}

#pragma warning restore 1591
