namespace Jallavik.DbSync.Framework.ContentWebService {
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum ContentResultType {
        
        /// <remarks/>
        Published,
        
        /// <remarks/>
        Staged,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum ContentMetadataType {
        
        /// <remarks/>
        HtmlTag,
        
        /// <remarks/>
        MetaTag,
        
        /// <remarks/>
        CollectionSelector,
        
        /// <remarks/>
        ListSummarySelector,
        
        /// <remarks/>
        ContentSelector,
        
        /// <remarks/>
        ImageSelector,
        
        /// <remarks/>
        LinkSelector,
        
        /// <remarks/>
        FileSelector,
        
        /// <remarks/>
        MenuSelector,
        
        /// <remarks/>
        UserSelector,
        
        /// <remarks/>
        SearchableProperty,
    }

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum ContentMetadataDataType {
        
        /// <remarks/>
        Text,
        
        /// <remarks/>
        Number,
        
        /// <remarks/>
        Byte,
        
        /// <remarks/>
        Double,
        
        /// <remarks/>
        Float,
        
        /// <remarks/>
        Integer,
        
        /// <remarks/>
        Long,
        
        /// <remarks/>
        Short,
        
        /// <remarks/>
        Date,
        
        /// <remarks/>
        Boolean,
        
        /// <remarks/>
        SingleSelect,
        
        /// <remarks/>
        MultiSelect,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(ConfigurationName="ContentWebService.ContentHttpPost")]
    public interface ContentHttpPost {
        
        // CODEGEN: Generating message contract since the operation CheckOutContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/CheckOutContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/CheckOutContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        CheckOutContentResponse2 CheckOutContent(CheckOutContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/CheckOutContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/CheckOutContentResponse")]
        System.IAsyncResult BeginCheckOutContent(CheckOutContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        CheckOutContentResponse2 EndCheckOutContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation CopyContentToFolder is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/CopyContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpPost/CopyContentToFolderResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        CopyContentToFolderResponse2 CopyContentToFolder(CopyContentToFolderRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/CopyContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpPost/CopyContentToFolderResponse")]
        System.IAsyncResult BeginCopyContentToFolder(CopyContentToFolderRequest2 request, System.AsyncCallback callback, object asyncState);
        
        CopyContentToFolderResponse2 EndCopyContentToFolder(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentForEditing is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetContentForEditingRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentForEditingResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetContentForEditingResponse2 GetContentForEditing(GetContentForEditingRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetContentForEditingRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentForEditingResponse")]
        System.IAsyncResult BeginGetContentForEditing(GetContentForEditingRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetContentForEditingResponse2 EndGetContentForEditing(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation DeleteContentItem is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/DeleteContentItemRequest", ReplyAction="http://tempuri.org/ContentHttpPost/DeleteContentItemResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        DeleteContentItemResponse2 DeleteContentItem(DeleteContentItemRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/DeleteContentItemRequest", ReplyAction="http://tempuri.org/ContentHttpPost/DeleteContentItemResponse")]
        System.IAsyncResult BeginDeleteContentItem(DeleteContentItemRequest2 request, System.AsyncCallback callback, object asyncState);
        
        DeleteContentItemResponse2 EndDeleteContentItem(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAddViewLanguage is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetAddViewLanguageRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAddViewLanguageResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetAddViewLanguageResponse2 GetAddViewLanguage(GetAddViewLanguageRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetAddViewLanguageRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAddViewLanguageResponse")]
        System.IAsyncResult BeginGetAddViewLanguage(GetAddViewLanguageRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetAddViewLanguageResponse2 EndGetAddViewLanguage(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllComments is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetAllCommentsRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllCommentsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetAllCommentsResponse2 GetAllComments(GetAllCommentsRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetAllCommentsRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllCommentsResponse")]
        System.IAsyncResult BeginGetAllComments(GetAllCommentsRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetAllCommentsResponse2 EndGetAllComments(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllTemplates is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetAllTemplatesRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllTemplatesResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetAllTemplatesResponse2 GetAllTemplates(GetAllTemplatesRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetAllTemplatesRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllTemplatesResponse")]
        System.IAsyncResult BeginGetAllTemplates(GetAllTemplatesRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetAllTemplatesResponse2 EndGetAllTemplates(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation UpdateContentMetaData is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/UpdateContentMetaDataRequest", ReplyAction="http://tempuri.org/ContentHttpPost/UpdateContentMetaDataResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        UpdateContentMetaDataResponse2 UpdateContentMetaData(UpdateContentMetaDataRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/UpdateContentMetaDataRequest", ReplyAction="http://tempuri.org/ContentHttpPost/UpdateContentMetaDataResponse")]
        System.IAsyncResult BeginUpdateContentMetaData(UpdateContentMetaDataRequest2 request, System.AsyncCallback callback, object asyncState);
        
        UpdateContentMetaDataResponse2 EndUpdateContentMetaData(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetAllUnassignedItemApprovals is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetAllUnassignedItemApprovalsRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllUnassignedItemApprovalsResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetAllUnassignedItemApprovalsResponse2 GetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetAllUnassignedItemApprovalsRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetAllUnassignedItemApprovalsResponse")]
        System.IAsyncResult BeginGetAllUnassignedItemApprovals(GetAllUnassignedItemApprovalsRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetAllUnassignedItemApprovalsResponse2 EndGetAllUnassignedItemApprovals(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetChildContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetChildContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetChildContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetChildContentResponse2 GetChildContent(GetChildContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetChildContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetChildContentResponse")]
        System.IAsyncResult BeginGetChildContent(GetChildContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetChildContentResponse2 EndGetChildContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetContentResponse2 GetContent(GetContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentResponse")]
        System.IAsyncResult BeginGetContent(GetContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetContentResponse2 EndGetContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentByHistory is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetContentByHistoryRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentByHistoryResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetContentByHistoryResponse2 GetContentByHistory(GetContentByHistoryRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetContentByHistoryRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentByHistoryResponse")]
        System.IAsyncResult BeginGetContentByHistory(GetContentByHistoryRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetContentByHistoryResponse2 EndGetContentByHistory(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentState is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetContentStateRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentStateResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetContentStateResponse2 GetContentState(GetContentStateRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetContentStateRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentStateResponse")]
        System.IAsyncResult BeginGetContentState(GetContentStateRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetContentStateResponse2 EndGetContentState(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetContentStatus is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetContentStatusRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentStatusResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetContentStatusResponse2 GetContentStatus(GetContentStatusRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetContentStatusRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetContentStatusResponse")]
        System.IAsyncResult BeginGetContentStatus(GetContentStatusRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetContentStatusResponse2 EndGetContentStatus(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation GetDomain is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/GetDomainRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetDomainResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        GetDomainResponse2 GetDomain(GetDomainRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/GetDomainRequest", ReplyAction="http://tempuri.org/ContentHttpPost/GetDomainResponse")]
        System.IAsyncResult BeginGetDomain(GetDomainRequest2 request, System.AsyncCallback callback, object asyncState);
        
        GetDomainResponse2 EndGetDomain(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation MoveContentToFolder is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/MoveContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpPost/MoveContentToFolderResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        MoveContentToFolderResponse2 MoveContentToFolder(MoveContentToFolderRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/MoveContentToFolderRequest", ReplyAction="http://tempuri.org/ContentHttpPost/MoveContentToFolderResponse")]
        System.IAsyncResult BeginMoveContentToFolder(MoveContentToFolderRequest2 request, System.AsyncCallback callback, object asyncState);
        
        MoveContentToFolderResponse2 EndMoveContentToFolder(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation PublishContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/PublishContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/PublishContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        PublishContentResponse2 PublishContent(PublishContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/PublishContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/PublishContentResponse")]
        System.IAsyncResult BeginPublishContent(PublishContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        PublishContentResponse2 EndPublishContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation RenameContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/RenameContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/RenameContentResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        RenameContentResponse2 RenameContent(RenameContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/RenameContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/RenameContentResponse")]
        System.IAsyncResult BeginRenameContent(RenameContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        RenameContentResponse2 EndRenameContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation SubmitForDelete is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/SubmitForDeleteRequest", ReplyAction="http://tempuri.org/ContentHttpPost/SubmitForDeleteResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        SubmitForDeleteResponse2 SubmitForDelete(SubmitForDeleteRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/SubmitForDeleteRequest", ReplyAction="http://tempuri.org/ContentHttpPost/SubmitForDeleteResponse")]
        System.IAsyncResult BeginSubmitForDelete(SubmitForDeleteRequest2 request, System.AsyncCallback callback, object asyncState);
        
        SubmitForDeleteResponse2 EndSubmitForDelete(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation UndoCheckout is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/UndoCheckoutRequest", ReplyAction="http://tempuri.org/ContentHttpPost/UndoCheckoutResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        UndoCheckoutResponse2 UndoCheckout(UndoCheckoutRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/UndoCheckoutRequest", ReplyAction="http://tempuri.org/ContentHttpPost/UndoCheckoutResponse")]
        System.IAsyncResult BeginUndoCheckout(UndoCheckoutRequest2 request, System.AsyncCallback callback, object asyncState);
        
        UndoCheckoutResponse2 EndUndoCheckout(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation NotifySubscriptionForSynchronizedContent is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentRespon" +
            "se")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        NotifySubscriptionForSynchronizedContentResponse2 NotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentRequest", ReplyAction="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentRespon" +
            "se")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContent(NotifySubscriptionForSynchronizedContentRequest2 request, System.AsyncCallback callback, object asyncState);
        
        NotifySubscriptionForSynchronizedContentResponse2 EndNotifySubscriptionForSynchronizedContent(System.IAsyncResult result);
        
        // CODEGEN: Generating message contract since the operation NotifySubscriptionForSynchronizedContentByType is neither RPC nor document wrapped.
        [System.ServiceModel.OperationContractAttribute(Action="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentByTypeRequest", ReplyAction="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentByType" +
            "Response")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        NotifySubscriptionForSynchronizedContentByTypeResponse2 NotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest2 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentByTypeRequest", ReplyAction="http://tempuri.org/ContentHttpPost/NotifySubscriptionForSynchronizedContentByType" +
            "Response")]
        System.IAsyncResult BeginNotifySubscriptionForSynchronizedContentByType(NotifySubscriptionForSynchronizedContentByTypeRequest2 request, System.AsyncCallback callback, object asyncState);
        
        NotifySubscriptionForSynchronizedContentByTypeResponse2 EndNotifySubscriptionForSynchronizedContentByType(System.IAsyncResult result);
    }
}
