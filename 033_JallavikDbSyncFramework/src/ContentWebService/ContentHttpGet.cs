namespace Jallavik.DbSync.Framework.ContentWebService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ContentWebService.ContentHttpGet")]
    public interface ContentHttpGet {
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/CheckOutContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/CheckOutContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse1 CheckOutContent(Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/CheckOutContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/CheckOutContentResponse")]
        System.IAsyncResult BeginCheckOutContent(Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse1 EndCheckOutContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/CopyContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpGet/CopyContentToFolderResponse")]
        Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse1 CopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/CopyContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpGet/CopyContentToFolderResponse")]
        System.IAsyncResult BeginCopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse1 EndCopyContentToFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetContentForEditingRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentForEditingResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse1 GetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetContentForEditingRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentForEditingResponse")]
        System.IAsyncResult BeginGetContentForEditing(Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetContentForEditingResponse1 EndGetContentForEditing(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/DeleteContentItemRequest", ReplyAction="http://tempuri.org/ContentHttpGet/DeleteContentItemResponse")]
        Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse1 DeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/DeleteContentItemRequest", ReplyAction="http://tempuri.org/ContentHttpGet/DeleteContentItemResponse")]
        System.IAsyncResult BeginDeleteContentItem(Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.DeleteContentItemResponse1 EndDeleteContentItem(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetAddViewLanguageRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAddViewLanguageResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse1 GetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetAddViewLanguageRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAddViewLanguageResponse")]
        System.IAsyncResult BeginGetAddViewLanguage(Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetAddViewLanguageResponse1 EndGetAddViewLanguage(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetAllCommentsRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllCommentsResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse1 GetAllComments(Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetAllCommentsRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllCommentsResponse")]
        System.IAsyncResult BeginGetAllComments(Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetAllCommentsResponse1 EndGetAllComments(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetAllTemplatesRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllTemplatesResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse1 GetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetAllTemplatesRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllTemplatesResponse")]
        System.IAsyncResult BeginGetAllTemplates(Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetAllTemplatesResponse1 EndGetAllTemplates(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/UpdateContentMetaDataRequest", ReplyAction="http://tempuri.org/ContentHttpGet/UpdateContentMetaDataResponse")]
        Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataResponse1 UpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/UpdateContentMetaDataRequest", ReplyAction="http://tempuri.org/ContentHttpGet/UpdateContentMetaDataResponse")]
        System.IAsyncResult BeginUpdateContentMetaData(Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.UpdateContentMetaDataResponse1 EndUpdateContentMetaData(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetAllUnassignedItemApprovalsRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllUnassignedItemApprovalsResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetAllUnassignedItemApprovalsResponse1 GetAllUnassignedItemApprovals(Jallavik.DbSync.Framework.ContentWebService.GetAllUnassignedItemApprovalsRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetAllUnassignedItemApprovalsRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetAllUnassignedItemApprovalsResponse")]
        System.IAsyncResult BeginGetAllUnassignedItemApprovals(Jallavik.DbSync.Framework.ContentWebService.GetAllUnassignedItemApprovalsRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetAllUnassignedItemApprovalsResponse1 EndGetAllUnassignedItemApprovals(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetChildContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetChildContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetChildContentResponse1 GetChildContent(Jallavik.DbSync.Framework.ContentWebService.GetChildContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetChildContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetChildContentResponse")]
        System.IAsyncResult BeginGetChildContent(Jallavik.DbSync.Framework.ContentWebService.GetChildContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetChildContentResponse1 EndGetChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetContentResponse1 GetContent(Jallavik.DbSync.Framework.ContentWebService.GetContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentResponse")]
        System.IAsyncResult BeginGetContent(Jallavik.DbSync.Framework.ContentWebService.GetContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetContentResponse1 EndGetContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetContentByHistoryRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentByHistoryResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetContentByHistoryResponse1 GetContentByHistory(Jallavik.DbSync.Framework.ContentWebService.GetContentByHistoryRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetContentByHistoryRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentByHistoryResponse")]
        System.IAsyncResult BeginGetContentByHistory(Jallavik.DbSync.Framework.ContentWebService.GetContentByHistoryRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetContentByHistoryResponse1 EndGetContentByHistory(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetContentStateRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentStateResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetContentStateResponse1 GetContentState(Jallavik.DbSync.Framework.ContentWebService.GetContentStateRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetContentStateRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentStateResponse")]
        System.IAsyncResult BeginGetContentState(Jallavik.DbSync.Framework.ContentWebService.GetContentStateRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetContentStateResponse1 EndGetContentState(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetContentStatusRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentStatusResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetContentStatusResponse1 GetContentStatus(Jallavik.DbSync.Framework.ContentWebService.GetContentStatusRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetContentStatusRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetContentStatusResponse")]
        System.IAsyncResult BeginGetContentStatus(Jallavik.DbSync.Framework.ContentWebService.GetContentStatusRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetContentStatusResponse1 EndGetContentStatus(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/GetDomainRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetDomainResponse")]
        Jallavik.DbSync.Framework.ContentWebService.GetDomainResponse1 GetDomain(Jallavik.DbSync.Framework.ContentWebService.GetDomainRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/GetDomainRequest", ReplyAction="http://tempuri.org/ContentHttpGet/GetDomainResponse")]
        System.IAsyncResult BeginGetDomain(Jallavik.DbSync.Framework.ContentWebService.GetDomainRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.GetDomainResponse1 EndGetDomain(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/MoveContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpGet/MoveContentToFolderResponse")]
        Jallavik.DbSync.Framework.ContentWebService.MoveContentToFolderResponse1 MoveContentToFolder(Jallavik.DbSync.Framework.ContentWebService.MoveContentToFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/MoveContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpGet/MoveContentToFolderResponse")]
        System.IAsyncResult BeginMoveContentToFolder(Jallavik.DbSync.Framework.ContentWebService.MoveContentToFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.MoveContentToFolderResponse1 EndMoveContentToFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/PublishContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/PublishContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.PublishContentResponse1 PublishContent(Jallavik.DbSync.Framework.ContentWebService.PublishContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/PublishContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/PublishContentResponse")]
        System.IAsyncResult BeginPublishContent(Jallavik.DbSync.Framework.ContentWebService.PublishContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.PublishContentResponse1 EndPublishContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/RenameContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/RenameContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.RenameContentResponse1 RenameContent(Jallavik.DbSync.Framework.ContentWebService.RenameContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/RenameContentRequest", ReplyAction="http://tempuri.org/ContentHttpGet/RenameContentResponse")]
        System.IAsyncResult BeginRenameContent(Jallavik.DbSync.Framework.ContentWebService.RenameContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.RenameContentResponse1 EndRenameContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/SubmitForDeleteRequest", ReplyAction="http://tempuri.org/ContentHttpGet/SubmitForDeleteResponse")]
        Jallavik.DbSync.Framework.ContentWebService.SubmitForDeleteResponse1 SubmitForDelete(Jallavik.DbSync.Framework.ContentWebService.SubmitForDeleteRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/SubmitForDeleteRequest", ReplyAction="http://tempuri.org/ContentHttpGet/SubmitForDeleteResponse")]
        System.IAsyncResult BeginSubmitForDelete(Jallavik.DbSync.Framework.ContentWebService.SubmitForDeleteRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.SubmitForDeleteResponse1 EndSubmitForDelete(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/UndoCheckoutRequest", ReplyAction="http://tempuri.org/ContentHttpGet/UndoCheckoutResponse")]
        Jallavik.DbSync.Framework.ContentWebService.UndoCheckoutResponse1 UndoCheckout(Jallavik.DbSync.Framework.ContentWebService.UndoCheckoutRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/UndoCheckoutRequest", ReplyAction="http://tempuri.org/ContentHttpGet/UndoCheckoutResponse")]
        System.IAsyncResult BeginUndoCheckout(Jallavik.DbSync.Framework.ContentWebService.UndoCheckoutRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.UndoCheckoutResponse1 EndUndoCheckout(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentReq" +
            "uest", ReplyAction="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentResponse")]
        Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentResponse1 NotifySubscriptionForSynchronizedContent(Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentReq" +
            "uest", ReplyAction="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentResponse")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContent(Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentResponse1 EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormat(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.DbSync.Framework.ContentWebService.BaseDataOfTemplateData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentByTy" +
            "peRequest", ReplyAction="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentByTy" +
            "peResponse")]
        Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentByTypeResponse1 NotifySubscriptionForSynchronizedContentByType(Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentByTypeRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentByTy" +
            "peRequest", ReplyAction="http://tempuri.org/ContentHttpGet/NotifySubscriptionForSynchronizedContentByTy" +
            "peResponse")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContentByType(Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentByTypeRequest1 request, System.AsyncCallback callback, object asyncState);
        
        Jallavik.DbSync.Framework.ContentWebService.NotifySubscriptionForSynchronizedContentByTypeResponse1 EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result);
    }
}
