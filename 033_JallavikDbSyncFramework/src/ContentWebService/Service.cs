namespace Jallavik.DbSync.Framework.ContentWebService {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ContentWebService.ContentSoap")]
    public interface ContentSoap {
        
        // CODEGEN: Generating message contract since the operation CheckOutContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CheckOutContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CheckOutContentResponse CheckOutContent(CheckOutContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/CheckOutContent", ReplyAction="*")]
        System.IAsyncResult BeginCheckOutContent(CheckOutContentRequest request, System.AsyncCallback callback, object asyncState);
        
        CheckOutContentResponse EndCheckOutContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation SaveContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SaveContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SaveContentResponse SaveContent(SaveContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/SaveContent", ReplyAction="*")]
        System.IAsyncResult BeginSaveContent(SaveContentRequest request, System.AsyncCallback callback, object asyncState);
        
        SaveContentResponse EndSaveContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation CopyContentToFolder is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/CopyContentToFolder", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CopyContentToFolderResponse CopyContentToFolder(CopyContentToFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/CopyContentToFolder", ReplyAction="*")]
        System.IAsyncResult BeginCopyContentToFolder(CopyContentToFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        CopyContentToFolderResponse EndCopyContentToFolder(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation AddContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/AddContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentResponse AddContent(AddContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/AddContent", ReplyAction="*")]
        System.IAsyncResult BeginAddContent(AddContentRequest request, System.AsyncCallback callback, object asyncState);
        
        AddContentResponse EndAddContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation AddContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/AddContentWithUser", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentWithUser1 AddContent1(AddContentWithUser request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/AddContentWithUser", ReplyAction="*")]
        System.IAsyncResult BeginAddContent1(AddContentWithUser request, System.AsyncCallback callback, object asyncState);
        
        AddContentWithUser1 EndAddContent1(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation AddContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/AddContent With overload Parameter CleanHtml", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentWithoverloadParameterCleanHtml1 AddContent2(AddContentWithoverloadParameterCleanHtml request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/AddContent With overload Parameter CleanHtml", ReplyAction="*")]
        System.IAsyncResult BeginAddContent2(AddContentWithoverloadParameterCleanHtml request, System.AsyncCallback callback, object asyncState);
        
        AddContentWithoverloadParameterCleanHtml1 EndAddContent2(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation AddContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/AddContent With ContentID", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentWithContentID1 AddContent3(AddContentWithContentID request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/AddContent With ContentID", ReplyAction="*")]
        System.IAsyncResult BeginAddContent3(AddContentWithContentID request, System.AsyncCallback callback, object asyncState);
        
        AddContentWithContentID1 EndAddContent3(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation AddContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/AddContent with XmlID and TemplateID", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentwithXmlIDandTemplateID1 AddContent4(AddContentwithXmlIDandTemplateID request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/AddContent with XmlID and TemplateID", ReplyAction="*")]
        System.IAsyncResult BeginAddContent4(AddContentwithXmlIDandTemplateID request, System.AsyncCallback callback, object asyncState);
        
        AddContentwithXmlIDandTemplateID1 EndAddContent4(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentForEditing is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetContentForEditing", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentForEditingResponse GetContentForEditing(GetContentForEditingRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetContentForEditing", ReplyAction="*")]
        System.IAsyncResult BeginGetContentForEditing(GetContentForEditingRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentForEditingResponse EndGetContentForEditing(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation DeleteContentItem is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/DeleteContentItem", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeleteContentItemResponse DeleteContentItem(DeleteContentItemRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/DeleteContentItem", ReplyAction="*")]
        System.IAsyncResult BeginDeleteContentItem(DeleteContentItemRequest request, System.AsyncCallback callback, object asyncState);
        
        DeleteContentItemResponse EndDeleteContentItem(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAddViewLanguage is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAddViewLanguage", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAddViewLanguageResponse GetAddViewLanguage(GetAddViewLanguageRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetAddViewLanguage", ReplyAction="*")]
        System.IAsyncResult BeginGetAddViewLanguage(GetAddViewLanguageRequest request, System.AsyncCallback callback, object asyncState);
        
        GetAddViewLanguageResponse EndGetAddViewLanguage(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllComments is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllComments", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAllCommentsResponse GetAllComments(GetAllCommentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetAllComments", ReplyAction="*")]
        System.IAsyncResult BeginGetAllComments(GetAllCommentsRequest request, System.AsyncCallback callback, object asyncState);
        
        GetAllCommentsResponse EndGetAllComments(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllTemplates is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllTemplates", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAllTemplatesResponse GetAllTemplates(GetAllTemplatesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetAllTemplates", ReplyAction="*")]
        System.IAsyncResult BeginGetAllTemplates(GetAllTemplatesRequest request, System.AsyncCallback callback, object asyncState);
        
        GetAllTemplatesResponse EndGetAllTemplates(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation UpdateContentMetaData is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UpdateContentMetaData", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        UpdateContentMetaDataResponse UpdateContentMetaData(UpdateContentMetaDataRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/UpdateContentMetaData", ReplyAction="*")]
        System.IAsyncResult BeginUpdateContentMetaData(UpdateContentMetaDataRequest request, System.AsyncCallback callback, object asyncState);
        
        UpdateContentMetaDataResponse EndUpdateContentMetaData(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllUnassignedItemApprovals is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetAllUnassignedItemApprovals", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAllUnassignedItemApprovalsResponse GetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetAllUnassignedItemApprovals", ReplyAction="*")]
        System.IAsyncResult BeginGetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest request, System.AsyncCallback callback, object asyncState);
        
        GetAllUnassignedItemApprovalsResponse EndGetAllUnassignedItemApprovals(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetChildContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetChildContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildContentResponse GetChildContent(GetChildContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetChildContent", ReplyAction="*")]
        System.IAsyncResult BeginGetChildContent(GetChildContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetChildContentResponse EndGetChildContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetChildContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetChildContentWithPaging", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildContentWithPaging1 GetChildContent1(GetChildContentWithPaging request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetChildContentWithPaging", ReplyAction="*")]
        System.IAsyncResult BeginGetChildContent1(GetChildContentWithPaging request, System.AsyncCallback callback, object asyncState);
        
        GetChildContentWithPaging1 EndGetChildContent1(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentResponse GetContent(GetContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetContent", ReplyAction="*")]
        System.IAsyncResult BeginGetContent(GetContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentResponse EndGetContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentByHistory is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetContentByHistory", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentByHistoryResponse GetContentByHistory(GetContentByHistoryRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetContentByHistory", ReplyAction="*")]
        System.IAsyncResult BeginGetContentByHistory(GetContentByHistoryRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentByHistoryResponse EndGetContentByHistory(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentState is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetContentState", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentStateResponse GetContentState(GetContentStateRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetContentState", ReplyAction="*")]
        System.IAsyncResult BeginGetContentState(GetContentStateRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentStateResponse EndGetContentState(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentStatus is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetContentStatus", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentStatusResponse GetContentStatus(GetContentStatusRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetContentStatus", ReplyAction="*")]
        System.IAsyncResult BeginGetContentStatus(GetContentStatusRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentStatusResponse EndGetContentStatus(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetDomain is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/GetDomain", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetDomainResponse GetDomain(GetDomainRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/GetDomain", ReplyAction="*")]
        System.IAsyncResult BeginGetDomain(GetDomainRequest request, System.AsyncCallback callback, object asyncState);
        
        GetDomainResponse EndGetDomain(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation MoveContentToFolder is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/MoveContentToFolder", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        MoveContentToFolderResponse MoveContentToFolder(MoveContentToFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/MoveContentToFolder", ReplyAction="*")]
        System.IAsyncResult BeginMoveContentToFolder(MoveContentToFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        MoveContentToFolderResponse EndMoveContentToFolder(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation PublishContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/PublishContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        PublishContentResponse PublishContent(PublishContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/PublishContent", ReplyAction="*")]
        System.IAsyncResult BeginPublishContent(PublishContentRequest request, System.AsyncCallback callback, object asyncState);
        
        PublishContentResponse EndPublishContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation RenameContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/RenameContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RenameContentResponse RenameContent(RenameContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/RenameContent", ReplyAction="*")]
        System.IAsyncResult BeginRenameContent(RenameContentRequest request, System.AsyncCallback callback, object asyncState);
        
        RenameContentResponse EndRenameContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation SubmitForDelete is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/SubmitForDelete", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SubmitForDeleteResponse SubmitForDelete(SubmitForDeleteRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/SubmitForDelete", ReplyAction="*")]
        System.IAsyncResult BeginSubmitForDelete(SubmitForDeleteRequest request, System.AsyncCallback callback, object asyncState);
        
        SubmitForDeleteResponse EndSubmitForDelete(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation UndoCheckout is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/UndoCheckout", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        UndoCheckoutResponse UndoCheckout(UndoCheckoutRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/UndoCheckout", ReplyAction="*")]
        System.IAsyncResult BeginUndoCheckout(UndoCheckoutRequest request, System.AsyncCallback callback, object asyncState);
        
        UndoCheckoutResponse EndUndoCheckout(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation NotifySubscriptionForSynchronizedContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/NotifySubscriptionForSynchronizedContent", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        NotifySubscriptionForSynchronizedContentResponse NotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/NotifySubscriptionForSynchronizedContent", ReplyAction="*")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest request, System.AsyncCallback callback, object asyncState);
        
        NotifySubscriptionForSynchronizedContentResponse EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation NotifySubscriptionForSynchronizedContentByType is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/NotifySubscriptionForSynchronizedContentByType", ReplyAction="*")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        NotifySubscriptionForSynchronizedContentByTypeResponse NotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/NotifySubscriptionForSynchronizedContentByType", ReplyAction="*")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest request, System.AsyncCallback callback, object asyncState);
        
        NotifySubscriptionForSynchronizedContentByTypeResponse EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result);
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TemplateType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TemplateSubType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        Workspace,
        
        /// <remarks/>
        Photos,
        
        /// <remarks/>
        Blog,
        
        /// <remarks/>
        Wireframes,
        
        /// <remarks/>
        Profile,
        
        /// <remarks/>
        Calendar,
        
        /// <remarks/>
        Forum,
        
        /// <remarks/>
        MasterLayout,
    }
}
