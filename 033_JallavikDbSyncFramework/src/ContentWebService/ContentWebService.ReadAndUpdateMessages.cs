namespace Jallavik.DbSync.Framework.ContentWebService
{
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.ServiceModel;
    using System.ComponentModel;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="AddContent With ContentIDResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class AddContentWithContentID1
    {
        
        [System.Xml.Serialization.XmlElementAttribute("AddContent With ContentIDResult")]
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long AddContentWithContentIDResult;
        
        public AddContentWithContentID1()
        {
        }
        
        public AddContentWithContentID1(long AddContentWithContentIDResult)
        {
            this.AddContentWithContentIDResult = AddContentWithContentIDResult;
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="AddContent with XmlID and TemplateID", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class AddContentwithXmlIDandTemplateID
    {
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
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
        public long XmlId;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=11)]
        public long TemplateID;
        
        public AddContentwithXmlIDandTemplateID()
        {
        }
        
        public AddContentwithXmlIDandTemplateID(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentTitle, string ContentComment, string ContentHtml, string SearchText, string SummaryHtml, string ContentLanguage, long FolderId, object GoLive, object EndDate, string MetaInfoXml, long XmlId, long TemplateID)
        {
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
            this.XmlId = XmlId;
            this.TemplateID = TemplateID;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="AddContent with XmlID and TemplateIDResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class AddContentwithXmlIDandTemplateID1
    {
        [System.Xml.Serialization.XmlElementAttribute("AddContent with XmlID and TemplateIDResult")]
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long AddContentwithXmlIDandTemplateIDResult;
        
        public AddContentwithXmlIDandTemplateID1()
        {
        }
        
        public AddContentwithXmlIDandTemplateID1(long AddContentwithXmlIDandTemplateIDResult)
        {
            this.AddContentwithXmlIDandTemplateIDResult = AddContentwithXmlIDandTemplateIDResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentForEditing", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentForEditingRequest
    {
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        public GetContentForEditingRequest()
        {
        }
        
        public GetContentForEditingRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentForEditingResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentForEditingResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ContentEditData GetContentForEditingResult;
        
        public GetContentForEditingResponse()
        {
        }
        
        public GetContentForEditingResponse(ContentEditData GetContentForEditingResult)
        {
            this.GetContentForEditingResult = GetContentForEditingResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="DeleteContentItem", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class DeleteContentItemRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        public DeleteContentItemRequest()
        {
        }
        
        public DeleteContentItemRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="DeleteContentItemResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class DeleteContentItemResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public bool DeleteContentItemResult;
        
        public DeleteContentItemResponse()
        {
        }
        
        public DeleteContentItemResponse(bool DeleteContentItemResult)
        {
            this.DeleteContentItemResult = DeleteContentItemResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAddViewLanguage", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAddViewLanguageRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        public GetAddViewLanguageRequest()
        {
        }
        
        public GetAddViewLanguageRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAddViewLanguageResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAddViewLanguageResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public LanguageData[] GetAddViewLanguageResult;
        
        public GetAddViewLanguageResponse()
        {
        }
        
        public GetAddViewLanguageResponse(LanguageData[] GetAddViewLanguageResult)
        {
            this.GetAddViewLanguageResult = GetAddViewLanguageResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllComments", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllCommentsRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long KeyID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public long CommentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
        public long RefID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
        public string RefType;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=4)]
        public long UserID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=5)]
        public string OrderBy;
        
        public GetAllCommentsRequest()
        {
        }
        
        public GetAllCommentsRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long KeyID, long CommentID, long RefID, string RefType, long UserID, string OrderBy)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.KeyID = KeyID;
            this.CommentID = CommentID;
            this.RefID = RefID;
            this.RefType = RefType;
            this.UserID = UserID;
            this.OrderBy = OrderBy;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllCommentsResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllCommentsResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public CommentData[] GetAllCommentsResult;
        
        public GetAllCommentsResponse()
        {
        }
        
        public GetAllCommentsResponse(CommentData[] GetAllCommentsResult)
        {
            this.GetAllCommentsResult = GetAllCommentsResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllTemplates", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllTemplatesRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public string OrderBy;
        
        public GetAllTemplatesRequest()
        {
        }
        
        public GetAllTemplatesRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string OrderBy)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.OrderBy = OrderBy;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllTemplatesResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllTemplatesResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public TemplateData[] GetAllTemplatesResult;
        
        public GetAllTemplatesResponse()
        {
        }
        
        public GetAllTemplatesResponse(TemplateData[] GetAllTemplatesResult)
        {
            this.GetAllTemplatesResult = GetAllTemplatesResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="UpdateContentMetaData", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class UpdateContentMetaDataRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public long MetaDataTypeID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
        public string MetaDataText;
        
        public UpdateContentMetaDataRequest()
        {
        }
        
        public UpdateContentMetaDataRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long MetaDataTypeID, string MetaDataText)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.MetaDataTypeID = MetaDataTypeID;
            this.MetaDataText = MetaDataText;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="UpdateContentMetaDataResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class UpdateContentMetaDataResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public bool UpdateContentMetaDataResult;
        
        public UpdateContentMetaDataResponse()
        {
        }
        
        public UpdateContentMetaDataResponse(bool UpdateContentMetaDataResult)
        {
            this.UpdateContentMetaDataResult = UpdateContentMetaDataResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllUnassignedItemApprovals", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllUnassignedItemApprovalsRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public string ItemType;
        
        public GetAllUnassignedItemApprovalsRequest()
        {
        }
        
        public GetAllUnassignedItemApprovalsRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string ItemType)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.ItemType = ItemType;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetAllUnassignedItemApprovalsResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetAllUnassignedItemApprovalsResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ApprovalData[] GetAllUnassignedItemApprovalsResult;
        
        public GetAllUnassignedItemApprovalsResponse()
        {
        }
        
        public GetAllUnassignedItemApprovalsResponse(ApprovalData[] GetAllUnassignedItemApprovalsResult)
        {
            this.GetAllUnassignedItemApprovalsResult = GetAllUnassignedItemApprovalsResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetChildContent", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetChildContentRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long FolderID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public bool Recursive;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
        public string OrderBy;
        
        public GetChildContentRequest()
        {
        }
        
        public GetChildContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.FolderID = FolderID;
            this.Recursive = Recursive;
            this.OrderBy = OrderBy;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetChildContentResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetChildContentResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ContentData[] GetChildContentResult;
        
        public GetChildContentResponse()
        {
        }
        
        public GetChildContentResponse(ContentData[] GetChildContentResult)
        {
            this.GetChildContentResult = GetChildContentResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetChildContentWithPaging", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetChildContentWithPaging
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long FolderID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public bool Recursive;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=2)]
        public string OrderBy;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=3)]
        public PagingInfo pagingInfo;
        
        public GetChildContentWithPaging()
        {
        }
        
        public GetChildContentWithPaging(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long FolderID, bool Recursive, string OrderBy, PagingInfo pagingInfo)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.FolderID = FolderID;
            this.Recursive = Recursive;
            this.OrderBy = OrderBy;
            this.pagingInfo = pagingInfo;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetChildContentWithPagingResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetChildContentWithPaging1
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ContentData[] GetChildContentWithPagingResult;
        
        public GetChildContentWithPaging1()
        {
        }
        
        public GetChildContentWithPaging1(ContentData[] GetChildContentWithPagingResult)
        {
            this.GetChildContentWithPagingResult = GetChildContentWithPagingResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContent", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long ContentID;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=1)]
        public ContentResultType ResultType;
        
        public GetContentRequest()
        {
        }
        
        public GetContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, ContentResultType ResultType)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.ResultType = ResultType;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ContentData GetContentResult;
        
        public GetContentResponse()
        {
        }
        
        public GetContentResponse(ContentData GetContentResult)
        {
            this.GetContentResult = GetContentResult;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentByHistory", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentByHistoryRequest
    {
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;
        
        [System.ServiceModel.MessageHeaderAttribute(Namespace="http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public long HistoryID;
        
        public GetContentByHistoryRequest()
        {
        }
        
        public GetContentByHistoryRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long HistoryID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.HistoryID = HistoryID;
        }
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ServiceModel.MessageContractAttribute(WrapperName="GetContentByHistoryResponse", WrapperNamespace="http://tempuri.org/", IsWrapped=true)]
    public partial class GetContentByHistoryResponse
    {
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://tempuri.org/", Order=0)]
        public ContentData GetContentByHistoryResult;
        
        public GetContentByHistoryResponse()
        {
        }
        
        public GetContentByHistoryResponse(ContentData GetContentByHistoryResult)
        {
            this.GetContentByHistoryResult = GetContentByHistoryResult;
        }
    }
}
