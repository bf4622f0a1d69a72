namespace Jallavik.Sync.Communication.ContentServiceReference {

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace = "http://www.jallavik.com/webservices/", ConfigurationName = "ContentServiceReference.ContentServiceHttpGet")]
    public interface ContentServiceHttpGet {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLoginResponse DoLogin(DoLoginRequest request);

        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginResponse")]
        System.IAsyncResult BeginDoLogin(DoLoginRequest request, System.AsyncCallback callback, object asyncState);
        
        DoLoginResponse EndDoLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/FirePreSyncStrategiesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/FirePreSyncStrategiesResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        FirePreSyncStrategiesResponse FirePreSyncStrategies(FirePreSyncStrategiesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/FirePreSyncStrategiesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/FirePreSyncStrategiesResponse")]
        System.IAsyncResult BeginFirePreSyncStrategies(FirePreSyncStrategiesRequest request, System.AsyncCallback callback, object asyncState);
        
        FirePreSyncStrategiesResponse EndFirePreSyncStrategies(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLogoutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLogoutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLogoutResponse DoLogout(DoLogoutRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLogoutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLogoutResponse")]
        System.IAsyncResult BeginDoLogout(DoLogoutRequest request, System.AsyncCallback callback, object asyncState);
        
        DoLogoutResponse EndDoLogout(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentResponse GetContent(GetContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetContentResponse")]
        System.IAsyncResult BeginGetContent(GetContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetContentResponse EndGetContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetFolderResponse GetFolder(GetFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFolderResponse")]
        System.IAsyncResult BeginGetFolder(GetFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        GetFolderResponse EndGetFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildFoldersResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildFoldersResponse GetChildFolders(GetChildFoldersRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildFoldersResponse")]
        System.IAsyncResult BeginGetChildFolders(GetChildFoldersRequest request, System.AsyncCallback callback, object asyncState);
        
        GetChildFoldersResponse EndGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesFolderResponse")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        GetFavoritesFolderResponse GetFavoritesFolder(GetFavoritesFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesFolderResponse")]
        System.IAsyncResult BeginGetFavoritesFolder(GetFavoritesFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        GetFavoritesFolderResponse EndGetFavoritesFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/AddContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/AddContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentResponse AddContent(AddContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/AddContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/AddContentResponse")]
        System.IAsyncResult BeginAddContent(AddContentRequest request, System.AsyncCallback callback, object asyncState);
        
        AddContentResponse EndAddContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeleteContentResponse DeleteContent(DeleteContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteContentResponse")]
        System.IAsyncResult BeginDeleteContent(DeleteContentRequest request, System.AsyncCallback callback, object asyncState);
        
        DeleteContentResponse EndDeleteContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeleteFolderResponse DeleteFolder(DeleteFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeleteFolderResponse")]
        System.IAsyncResult BeginDeleteFolder(DeleteFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        DeleteFolderResponse EndDeleteFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RenameContentResponse RenameContent(RenameContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameContentResponse")]
        System.IAsyncResult BeginRenameContent(RenameContentRequest request, System.AsyncCallback callback, object asyncState);
        
        RenameContentResponse EndRenameContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/ApproveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/ApproveContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        ApproveContentResponse ApproveContent(ApproveContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/ApproveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/ApproveContentResponse")]
        System.IAsyncResult BeginApproveContent(ApproveContentRequest request, System.AsyncCallback callback, object asyncState);
        
        ApproveContentResponse EndApproveContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RestoreHistroyRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RestoreHistroyResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RestoreHistroyResponse RestoreHistroy(RestoreHistroyRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RestoreHistroyRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RestoreHistroyResponse")]
        System.IAsyncResult BeginRestoreHistroy(RestoreHistroyRequest request, System.AsyncCallback callback, object asyncState);
        
        RestoreHistroyResponse EndRestoreHistroy(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeclineContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeclineContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeclineContentResponse DeclineContent(DeclineContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeclineContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DeclineContentResponse")]
        System.IAsyncResult BeginDeclineContent(DeclineContentRequest request, System.AsyncCallback callback, object asyncState);
        
        DeclineContentResponse EndDeclineContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RenameFolderResponse RenameFolder(RenameFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RenameFolderResponse")]
        System.IAsyncResult BeginRenameFolder(RenameFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        RenameFolderResponse EndRenameFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/MoveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/MoveContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        MoveContentResponse MoveContent(MoveContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/MoveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/MoveContentResponse")]
        System.IAsyncResult BeginMoveContent(MoveContentRequest request, System.AsyncCallback callback, object asyncState);
        
        MoveContentResponse EndMoveContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CopyContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CopyContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CopyContentResponse CopyContent(CopyContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CopyContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CopyContentResponse")]
        System.IAsyncResult BeginCopyContent(CopyContentRequest request, System.AsyncCallback callback, object asyncState);
        
        CopyContentResponse EndCopyContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CheckContentOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CheckContentOutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CheckContentOutResponse CheckContentOut(CheckContentOutRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CheckContentOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CheckContentOutResponse")]
        System.IAsyncResult BeginCheckContentOut(CheckContentOutRequest request, System.AsyncCallback callback, object asyncState);
        
        CheckContentOutResponse EndCheckContentOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/IsContentCheckedOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/IsContentCheckedOutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IsContentCheckedOutResponse IsContentCheckedOut(IsContentCheckedOutRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/IsContentCheckedOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/IsContentCheckedOutResponse")]
        System.IAsyncResult BeginIsContentCheckedOut(IsContentCheckedOutRequest request, System.AsyncCallback callback, object asyncState);
        
        IsContentCheckedOutResponse EndIsContentCheckedOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CanAddToFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CanAddToFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CanAddToFolderResponse CanAddToFolder(CanAddToFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/CanAddToFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/CanAddToFolderResponse")]
        System.IAsyncResult BeginCanAddToFolder(CanAddToFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        CanAddToFolderResponse EndCanAddToFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/UndoCheckOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/UndoCheckOutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        UndoCheckOutResponse UndoCheckOut(UndoCheckOutRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/UndoCheckOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/UndoCheckOutResponse")]
        System.IAsyncResult BeginUndoCheckOut(UndoCheckOutRequest request, System.AsyncCallback callback, object asyncState);
        
        UndoCheckOutResponse EndUndoCheckOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/PublishContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/PublishContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        PublishContentResponse PublishContent(PublishContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/PublishContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/PublishContentResponse")]
        System.IAsyncResult BeginPublishContent(PublishContentRequest request, System.AsyncCallback callback, object asyncState);
        
        PublishContentResponse EndPublishContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildContentResponse GetChildContent(GetChildContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetChildContentResponse")]
        System.IAsyncResult BeginGetChildContent(GetChildContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetChildContentResponse EndGetChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginForUploadRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginForUploadResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLoginForUploadResponse DoLoginForUpload(DoLoginForUploadRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginForUploadRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/DoLoginForUploadResponse")]
        System.IAsyncResult BeginDoLoginForUpload(DoLoginForUploadRequest request, System.AsyncCallback callback, object asyncState);
        
        DoLoginForUploadResponse EndDoLoginForUpload(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetForumChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetForumChildContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetForumChildContentResponse GetForumChildContent(GetForumChildContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetForumChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetForumChildContentResponse")]
        System.IAsyncResult BeginGetForumChildContent(GetForumChildContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetForumChildContentResponse EndGetForumChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RemoveTaskRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RemoveTaskResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RemoveTaskResponse RemoveTask(RemoveTaskRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/RemoveTaskRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/RemoveTaskResponse")]
        System.IAsyncResult BeginRemoveTask(RemoveTaskRequest request, System.AsyncCallback callback, object asyncState);
        
        RemoveTaskResponse EndRemoveTask(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetFavoritesContentResponse GetFavoritesContent(GetFavoritesContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetFavoritesContentResponse")]
        System.IAsyncResult BeginGetFavoritesContent(GetFavoritesContentRequest request, System.AsyncCallback callback, object asyncState);
        
        GetFavoritesContentResponse EndGetFavoritesContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetAllLanguagesResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAllLanguagesResponse GetAllLanguages(GetAllLanguagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/GetAllLanguagesResponse")]
        System.IAsyncResult BeginGetAllLanguages(GetAllLanguagesRequest request, System.AsyncCallback callback, object asyncState);
        
        GetAllLanguagesResponse EndGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetAllLanguagesResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetAllLanguagesResponse SolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetAllLanguagesResponse")]
        System.IAsyncResult BeginSolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetAllLanguagesResponse EndSolraRexGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/QuickDeployContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/QuickDeployContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        QuickDeployContentResponse QuickDeployContent(QuickDeployContentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/QuickDeployContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/QuickDeployContentResponse")]
        System.IAsyncResult BeginQuickDeployContent(QuickDeployContentRequest request, System.AsyncCallback callback, object asyncState);
        
        QuickDeployContentResponse EndQuickDeployContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildFoldersResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetChildFoldersResponse SolraRexGetChildFolders(SolraRexGetChildFoldersRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildFoldersResponse")]
        System.IAsyncResult BeginSolraRexGetChildFolders(SolraRexGetChildFoldersRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetChildFoldersResponse EndSolraRexGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildDocumentsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildDocumentsResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetChildDocumentsResponse SolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildDocumentsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetChildDocumentsResponse")]
        System.IAsyncResult BeginSolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetChildDocumentsResponse EndSolraRexGetChildDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFoldersAndDocumentsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFoldersAndDocumentsResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetFoldersAndDocumentsResponse SolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFoldersAndDocumentsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFoldersAndDocumentsResponse")]
        System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetFoldersAndDocumentsResponse EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetDocumentResponse SolraRexGetDocument(SolraRexGetDocumentRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentResponse")]
        System.IAsyncResult BeginSolraRexGetDocument(SolraRexGetDocumentRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentResponse EndSolraRexGetDocument(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentByAssetIDRe" +
            "quest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentByAssetIDResp" +
            "onse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetDocumentByAssetIDResponse SolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentByAssetIDRe" +
            "quest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentByAssetIDResp" +
            "onse")]
        System.IAsyncResult BeginSolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentByAssetIDResponse EndSolraRexGetDocumentByAssetID(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentQuicklink" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentQuicklink" +
            "Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        SolraRexGetDocumentQuicklinkResponse SolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentQuicklink" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetDocumentQuicklink" +
            "Response")]
        System.IAsyncResult BeginSolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentQuicklinkResponse EndSolraRexGetDocumentQuicklink(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFileExtensionsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFileExtensionsResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetFileExtensionsResponse SolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFileExtensionsRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetFileExtensionsResponse")]
        System.IAsyncResult BeginSolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetFileExtensionsResponse EndSolraRexGetFileExtensions(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetSnippetRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetSnippetRespon" +
            "se")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetSnippetResponse SolraRexGetSnippet(SolraRexGetSnippetRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetSnippetRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetSnippetRespon" +
            "se")]
        System.IAsyncResult BeginSolraRexGetSnippet(SolraRexGetSnippetRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetSnippetResponse EndSolraRexGetSnippet(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetParentIdRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetParentIdResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetParentIdResponse SolraRexGetParentId(SolraRexGetParentIdRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetParentIdRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetParentIdResponse")]
        System.IAsyncResult BeginSolraRexGetParentId(SolraRexGetParentIdRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetParentIdResponse EndSolraRexGetParentId(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexUserLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexUserLoginResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexUserLoginResponse SolraRexUserLogin(SolraRexUserLoginRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexUserLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexUserLoginResponse")]
        System.IAsyncResult BeginSolraRexUserLogin(SolraRexUserLoginRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexUserLoginResponse EndSolraRexUserLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetHistoryRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetHistoryResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetHistoryResponse SolraRexGetHistory(SolraRexGetHistoryRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetHistoryRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexGetHistoryResponse")]
        System.IAsyncResult BeginSolraRexGetHistory(SolraRexGetHistoryRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetHistoryResponse EndSolraRexGetHistory(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexSearchHistoryRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexSearchHistoryResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexSearchHistoryResponse SolraRexSearchHistory(SolraRexSearchHistoryRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexSearchHistoryRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexSearchHistoryResponse")]
        System.IAsyncResult BeginSolraRexSearchHistory(SolraRexSearchHistoryRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexSearchHistoryResponse EndSolraRexSearchHistory(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexNewFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexNewFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexNewFolderResponse SolraRexNewFolder(SolraRexNewFolderRequest request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexNewFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpGet/SolraRexNewFolderResponse")]
        System.IAsyncResult BeginSolraRexNewFolder(SolraRexNewFolderRequest request, System.AsyncCallback callback, object asyncState);
        
        SolraRexNewFolderResponse EndSolraRexNewFolder(System.IAsyncResult result);
    }
}
