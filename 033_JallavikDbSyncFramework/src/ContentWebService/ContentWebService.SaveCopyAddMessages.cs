using System.Diagnostics;
using System.Xml.Serialization;
using System.ServiceModel;
using System.ComponentModel;


namespace Jallavik.DbSync.Framework.ContentWebService {
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="SaveContent", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class SaveContentRequest {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public Framework.ContentWebService.ContentEditData contentEditData;
		
		public SaveContentRequest() {
		}
		
		public SaveContentRequest(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, Framework.ContentWebService.ContentEditData contentEditData) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.contentEditData = contentEditData;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="SaveContentResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class SaveContentResponse {
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public bool SaveContentResult;
		
		public SaveContentResponse() {
		}
		
		public SaveContentResponse(bool SaveContentResult) {
			this.SaveContentResult = SaveContentResult;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="CopyContentToFolder", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class CopyContentToFolderRequest {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public string ContentID;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
		public long FolderID;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
		public string Language;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
		public bool Publish;
		
		public CopyContentToFolderRequest() {
		}
		
		public CopyContentToFolderRequest(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentID, long FolderID, string Language, bool Publish) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.ContentID = ContentID;
			this.FolderID = FolderID;
			this.Language = Language;
			this.Publish = Publish;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="CopyContentToFolderResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class CopyContentToFolderResponse {
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public Framework.ContentWebService.ContentData CopyContentToFolderResult;
		
		public CopyContentToFolderResponse() {
		}
		
		public CopyContentToFolderResponse(Framework.ContentWebService.ContentData CopyContentToFolderResult) {
			this.CopyContentToFolderResult = CopyContentToFolderResult;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContent", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentRequest {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public string ContentTitle;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
		public string ContentComment;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
		public string ContentHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
		public string SearchText;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=4)]
		public string SummaryHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=5)]
		public string ContentLanguage;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=6)]
		public long FolderId;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=7)]
		public object GoLive;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=8)]
		public object EndDate;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=9)]
		public string MetaInfoXml;
		
		public AddContentRequest() {
		}
		
		public AddContentRequest(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.ContentTitle = ContentTitle;
			this.ContentComment = ContentComment;
			this.ContentHtml = ContentHtml;
			this.SearchText = SearchText;
			this.SummaryHtml = SummaryHtml;
			this.ContentLanguage = ContentLanguage;
			this.FolderId = FolderId;
			this.GoLive = GoLive;
			this.EndDate = EndDate;
			this.MetaInfoXml = MetaInfoXml;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContentResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentResponse {
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public long AddContentResult;
		
		public AddContentResponse() {
		}
		
		public AddContentResponse(long AddContentResult) {
			this.AddContentResult = AddContentResult;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContentWithUser", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentWithUser {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public string Username;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
		public string Password;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
		public string Domain;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
		public string ContentTitle;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=4)]
		public string ContentComment;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=5)]
		public string ContentHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=6)]
		public string SearchText;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=7)]
		public string SummaryHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=8)]
		public string ContentLanguage;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=9)]
		public long FolderId;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=10)]
		public object GoLive;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=11)]
		public object EndDate;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=12)]
		public string MetaInfoXml;
		
		public AddContentWithUser() {
		}
		
		public AddContentWithUser(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string Username, string Password, string Domain, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.Username = Username;
			this.Password = Password;
			this.Domain = Domain;
			this.ContentTitle = ContentTitle;
			this.ContentComment = ContentComment;
			this.ContentHtml = ContentHtml;
			this.SearchText = SearchText;
			this.SummaryHtml = SummaryHtml;
			this.ContentLanguage = ContentLanguage;
			this.FolderId = FolderId;
			this.GoLive = GoLive;
			this.EndDate = EndDate;
			this.MetaInfoXml = MetaInfoXml;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContentWithUserResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentWithUser1 {
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public long AddContentWithUserResult;
		
		public AddContentWithUser1() {
		}
		
		public AddContentWithUser1(long AddContentWithUserResult) {
			this.AddContentWithUserResult = AddContentWithUserResult;
		}
	}

	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContent With overload Parameter CleanHtml", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentWithoverloadParameterCleanHtml {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public string ContentTitle;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
		public string ContentComment;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
		public string ContentHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
		public string SearchText;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=4)]
		public string SummaryHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=5)]
		public string ContentLanguage;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=6)]
		public long FolderId;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=7)]
		public object GoLive;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=8)]
		public object EndDate;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=9)]
		public string MetaInfoXml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=10)]
		public bool CleanHtml;
		
		public AddContentWithoverloadParameterCleanHtml() {
		}
		
		public AddContentWithoverloadParameterCleanHtml(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, bool CleanHtml) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.ContentTitle = ContentTitle;
			this.ContentComment = ContentComment;
			this.ContentHtml = ContentHtml;
			this.SearchText = SearchText;
			this.SummaryHtml = SummaryHtml;
			this.ContentLanguage = ContentLanguage;
			this.FolderId = FolderId;
			this.GoLive = GoLive;
			this.EndDate = EndDate;
			this.MetaInfoXml = MetaInfoXml;
			this.CleanHtml = CleanHtml;
		}
	}
	
	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContent With overload Parameter CleanHtmlResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentWithoverloadParameterCleanHtml1 {
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		[System.Xml.Serialization.XmlElementAttribute("AddContent With overload Parameter CleanHtmlResult")]
		public long AddContentWithoverloadParameterCleanHtmlResult;
		
		public AddContentWithoverloadParameterCleanHtml1() {
		}
		
		public AddContentWithoverloadParameterCleanHtml1(long AddContentWithoverloadParameterCleanHtmlResult) {
			this.AddContentWithoverloadParameterCleanHtmlResult = AddContentWithoverloadParameterCleanHtmlResult;
		}
	}

	[System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
	[System.Diagnostics.DebuggerStepThroughAttribute()]
	[System.ComponentModel.EditorBrowsableAttribute(EditorBrowsableState.Advanced)]
	[System.ServiceModel.MessageContractAttribute(WrapperName="AddContent With ContentID", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
	public class AddContentWithContentID {
		
		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.AuthenticationHeader AuthenticationHeader;

		[System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
		public Framework.ContentWebService.RequestInfoParameters RequestInfoParameters;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
		public string ContentTitle;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
		public string ContentComment;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
		public string ContentHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
		public string SearchText;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=4)]
		public string SummaryHtml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=5)]
		public string ContentLanguage;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=6)]
		public long FolderId;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=7)]
		public object GoLive;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=8)]
		public object EndDate;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=9)]
		public string MetaInfoXml;
		
		[System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=10)]
		public long ContentID;
		
		public AddContentWithContentID() {
		}
		
		public AddContentWithContentID(Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long ContentID) {
			this.AuthenticationHeader = AuthenticationHeader;
			this.RequestInfoParameters = RequestInfoParameters;
			this.ContentTitle = ContentTitle;
			this.ContentComment = ContentComment;
			this.ContentHtml = ContentHtml;
			this.SearchText = SearchText;
			this.SummaryHtml = SummaryHtml;
			this.ContentLanguage = ContentLanguage;
			this.FolderId = FolderId;
			this.GoLive = GoLive;
			this.EndDate = EndDate;
			this.MetaInfoXml = MetaInfoXml;
			this.ContentID = ContentID;
		}
	}
}
