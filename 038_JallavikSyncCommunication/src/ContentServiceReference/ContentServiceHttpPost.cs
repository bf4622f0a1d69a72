#pragma warning disable 1591

namespace Jallavik.Sync.Communication.ContentServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.jallavik.com/webservices/", ConfigurationName="ContentServiceReference.ContentServiceHttpPost")]
    public interface ContentServiceHttpPost {
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLoginResponse1 DoLogin(DoLoginRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginResponse")]
        System.IAsyncResult BeginDoLogin(DoLoginRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DoLoginResponse1 EndDoLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/FirePreSyncStrategiesRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/FirePreSyncStrategiesResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        FirePreSyncStrategiesResponse1 FirePreSyncStrategies(FirePreSyncStrategiesRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/FirePreSyncStrategiesRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/FirePreSyncStrategiesResponse" +
            "")]
        System.IAsyncResult BeginFirePreSyncStrategies(FirePreSyncStrategiesRequest1 request, System.AsyncCallback callback, object asyncState);
        
        FirePreSyncStrategiesResponse1 EndFirePreSyncStrategies(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLogoutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLogoutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLogoutResponse1 DoLogout(DoLogoutRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLogoutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLogoutResponse")]
        System.IAsyncResult BeginDoLogout(DoLogoutRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DoLogoutResponse1 EndDoLogout(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetContentResponse1 GetContent(GetContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetContentResponse")]
        System.IAsyncResult BeginGetContent(GetContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetContentResponse1 EndGetContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetFolderResponse1 GetFolder(GetFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFolderResponse")]
        System.IAsyncResult BeginGetFolder(GetFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetFolderResponse1 EndGetFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildFoldersResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildFoldersResponse1 GetChildFolders(GetChildFoldersRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildFoldersRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildFoldersResponse")]
        System.IAsyncResult BeginGetChildFolders(GetChildFoldersRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetChildFoldersResponse1 EndGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesFolderRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesFolderResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetFavoritesFolderResponse1 GetFavoritesFolder(GetFavoritesFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesFolderRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesFolderResponse" +
            "")]
        System.IAsyncResult BeginGetFavoritesFolder(GetFavoritesFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetFavoritesFolderResponse1 EndGetFavoritesFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/AddContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/AddContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        AddContentResponse1 AddContent(AddContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/AddContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/AddContentResponse")]
        System.IAsyncResult BeginAddContent(AddContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        AddContentResponse1 EndAddContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeleteContentResponse1 DeleteContent(DeleteContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteContentResponse")]
        System.IAsyncResult BeginDeleteContent(DeleteContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DeleteContentResponse1 EndDeleteContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeleteFolderResponse1 DeleteFolder(DeleteFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeleteFolderResponse")]
        System.IAsyncResult BeginDeleteFolder(DeleteFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DeleteFolderResponse1 EndDeleteFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RenameContentResponse1 RenameContent(RenameContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameContentResponse")]
        System.IAsyncResult BeginRenameContent(RenameContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        RenameContentResponse1 EndRenameContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/ApproveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/ApproveContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        ApproveContentResponse1 ApproveContent(ApproveContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/ApproveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/ApproveContentResponse")]
        System.IAsyncResult BeginApproveContent(ApproveContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        ApproveContentResponse1 EndApproveContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RestoreHistroyRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RestoreHistroyResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RestoreHistroyResponse1 RestoreHistroy(RestoreHistroyRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RestoreHistroyRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RestoreHistroyResponse")]
        System.IAsyncResult BeginRestoreHistroy(RestoreHistroyRequest1 request, System.AsyncCallback callback, object asyncState);
        
        RestoreHistroyResponse1 EndRestoreHistroy(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeclineContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeclineContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DeclineContentResponse1 DeclineContent(DeclineContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeclineContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DeclineContentResponse")]
        System.IAsyncResult BeginDeclineContent(DeclineContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DeclineContentResponse1 EndDeclineContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RenameFolderResponse1 RenameFolder(RenameFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RenameFolderResponse")]
        System.IAsyncResult BeginRenameFolder(RenameFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        RenameFolderResponse1 EndRenameFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/MoveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/MoveContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        MoveContentResponse1 MoveContent(MoveContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/MoveContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/MoveContentResponse")]
        System.IAsyncResult BeginMoveContent(MoveContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        MoveContentResponse1 EndMoveContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CopyContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CopyContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CopyContentResponse1 CopyContent(CopyContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CopyContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CopyContentResponse")]
        System.IAsyncResult BeginCopyContent(CopyContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        CopyContentResponse1 EndCopyContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CheckContentOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CheckContentOutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CheckContentOutResponse1 CheckContentOut(CheckContentOutRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CheckContentOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CheckContentOutResponse")]
        System.IAsyncResult BeginCheckContentOut(CheckContentOutRequest1 request, System.AsyncCallback callback, object asyncState);
        
        CheckContentOutResponse1 EndCheckContentOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/IsContentCheckedOutRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/IsContentCheckedOutResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        IsContentCheckedOutResponse1 IsContentCheckedOut(IsContentCheckedOutRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/IsContentCheckedOutRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/IsContentCheckedOutResponse" +
            "")]
        System.IAsyncResult BeginIsContentCheckedOut(IsContentCheckedOutRequest1 request, System.AsyncCallback callback, object asyncState);
        
        IsContentCheckedOutResponse1 EndIsContentCheckedOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CanAddToFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CanAddToFolderResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        CanAddToFolderResponse1 CanAddToFolder(CanAddToFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/CanAddToFolderRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/CanAddToFolderResponse")]
        System.IAsyncResult BeginCanAddToFolder(CanAddToFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        CanAddToFolderResponse1 EndCanAddToFolder(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/UndoCheckOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/UndoCheckOutResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        UndoCheckOutResponse1 UndoCheckOut(UndoCheckOutRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/UndoCheckOutRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/UndoCheckOutResponse")]
        System.IAsyncResult BeginUndoCheckOut(UndoCheckOutRequest1 request, System.AsyncCallback callback, object asyncState);
        
        UndoCheckOutResponse1 EndUndoCheckOut(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/PublishContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/PublishContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        PublishContentResponse1 PublishContent(PublishContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/PublishContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/PublishContentResponse")]
        System.IAsyncResult BeginPublishContent(PublishContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        PublishContentResponse1 EndPublishContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetChildContentResponse1 GetChildContent(GetChildContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetChildContentResponse")]
        System.IAsyncResult BeginGetChildContent(GetChildContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetChildContentResponse1 EndGetChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginForUploadRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginForUploadResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        DoLoginForUploadResponse1 DoLoginForUpload(DoLoginForUploadRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginForUploadRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/DoLoginForUploadResponse" +
            "")]
        System.IAsyncResult BeginDoLoginForUpload(DoLoginForUploadRequest1 request, System.AsyncCallback callback, object asyncState);
        
        DoLoginForUploadResponse1 EndDoLoginForUpload(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetForumChildContentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetForumChildContentResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetForumChildContentResponse1 GetForumChildContent(GetForumChildContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetForumChildContentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetForumChildContentResponse" +
            "")]
        System.IAsyncResult BeginGetForumChildContent(GetForumChildContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetForumChildContentResponse1 EndGetForumChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RemoveTaskRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RemoveTaskResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        RemoveTaskResponse1 RemoveTask(RemoveTaskRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/RemoveTaskRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/RemoveTaskResponse")]
        System.IAsyncResult BeginRemoveTask(RemoveTaskRequest1 request, System.AsyncCallback callback, object asyncState);
        
        RemoveTaskResponse1 EndRemoveTask(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesContentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesContentResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetFavoritesContentResponse1 GetFavoritesContent(GetFavoritesContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesContentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetFavoritesContentResponse" +
            "")]
        System.IAsyncResult BeginGetFavoritesContent(GetFavoritesContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetFavoritesContentResponse1 EndGetFavoritesContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetAllLanguagesResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        GetAllLanguagesResponse1 GetAllLanguages(GetAllLanguagesRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetAllLanguagesRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/GetAllLanguagesResponse")]
        System.IAsyncResult BeginGetAllLanguages(GetAllLanguagesRequest1 request, System.AsyncCallback callback, object asyncState);
        
        GetAllLanguagesResponse1 EndGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetAllLanguagesReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetAllLanguagesRes" +
            "ponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetAllLanguagesResponse1 SolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetAllLanguagesReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetAllLanguagesRes" +
            "ponse")]
        System.IAsyncResult BeginSolraRexGetAllLanguages(SolraRexGetAllLanguagesRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetAllLanguagesResponse1 EndSolraRexGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/QuickDeployContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/QuickDeployContentResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        QuickDeployContentResponse1 QuickDeployContent(QuickDeployContentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/QuickDeployContentRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/QuickDeployContentResponse")]
        System.IAsyncResult BeginQuickDeployContent(QuickDeployContentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        QuickDeployContentResponse1 EndQuickDeployContent(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildFoldersReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildFoldersRes" +
            "ponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetChildFoldersResponse1 SolraRexGetChildFolders(SolraRexGetChildFoldersRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildFoldersReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildFoldersRes" +
            "ponse")]
        System.IAsyncResult BeginSolraRexGetChildFolders(SolraRexGetChildFoldersRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetChildFoldersResponse1 EndSolraRexGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildDocuments" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildDocuments" +
            "Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetChildDocumentsResponse1 SolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildDocuments" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetChildDocuments" +
            "Response")]
        System.IAsyncResult BeginSolraRexGetChildDocuments(SolraRexGetChildDocumentsRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetChildDocumentsResponse1 EndSolraRexGetChildDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFoldersAndDocument" +
            "sRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFoldersAndDocument" +
            "sResponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetFoldersAndDocumentsResponse1 SolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFoldersAndDocument" +
            "sRequest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFoldersAndDocument" +
            "sResponse")]
        System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(SolraRexGetFoldersAndDocumentsRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetFoldersAndDocumentsResponse1 EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetDocumentResponse1 SolraRexGetDocument(SolraRexGetDocumentRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentResponse" +
            "")]
        System.IAsyncResult BeginSolraRexGetDocument(SolraRexGetDocumentRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentResponse1 EndSolraRexGetDocument(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentByAssetID" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentByAssetID" +
            "Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetDocumentByAssetIDResponse1 SolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentByAssetID" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentByAssetID" +
            "Response")]
        System.IAsyncResult BeginSolraRexGetDocumentByAssetID(SolraRexGetDocumentByAssetIDRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentByAssetIDResponse1 EndSolraRexGetDocumentByAssetID(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentQuicklink" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentQuicklink" +
            "Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetDocumentQuicklinkResponse1 SolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentQuicklink" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetDocumentQuicklink" +
            "Response")]
        System.IAsyncResult BeginSolraRexGetDocumentQuicklink(SolraRexGetDocumentQuicklinkRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetDocumentQuicklinkResponse1 EndSolraRexGetDocumentQuicklink(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFileExtensions" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFileExtensions" +
            "Response")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetFileExtensionsResponse1 SolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFileExtensions" +
            "Request", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetFileExtensions" +
            "Response")]
        System.IAsyncResult BeginSolraRexGetFileExtensions(SolraRexGetFileExtensionsRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetFileExtensionsResponse1 EndSolraRexGetFileExtensions(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetSnippetRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetSnippetResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetSnippetResponse1 SolraRexGetSnippet(SolraRexGetSnippetRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetSnippetRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetSnippetResponse" +
            "")]
        System.IAsyncResult BeginSolraRexGetSnippet(SolraRexGetSnippetRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetSnippetResponse1 EndSolraRexGetSnippet(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetParentIdRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetParentIdResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetParentIdResponse1 SolraRexGetParentId(SolraRexGetParentIdRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetParentIdRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetParentIdResponse" +
            "")]
        System.IAsyncResult BeginSolraRexGetParentId(SolraRexGetParentIdRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetParentIdResponse1 EndSolraRexGetParentId(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexUserLoginRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexUserLoginResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexUserLoginResponse1 SolraRexUserLogin(SolraRexUserLoginRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexUserLoginRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexUserLoginResponse" +
            "")]
        System.IAsyncResult BeginSolraRexUserLogin(SolraRexUserLoginRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexUserLoginResponse1 EndSolraRexUserLogin(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetHistoryRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetHistoryResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexGetHistoryResponse1 SolraRexGetHistory(SolraRexGetHistoryRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetHistoryRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexGetHistoryResponse" +
            "")]
        System.IAsyncResult BeginSolraRexGetHistory(SolraRexGetHistoryRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexGetHistoryResponse1 EndSolraRexGetHistory(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexSearchHistoryReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexSearchHistoryRes" +
            "ponse")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexSearchHistoryResponse1 SolraRexSearchHistory(SolraRexSearchHistoryRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexSearchHistoryReq" +
            "uest", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexSearchHistoryRes" +
            "ponse")]
        System.IAsyncResult BeginSolraRexSearchHistory(SolraRexSearchHistoryRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexSearchHistoryResponse1 EndSolraRexSearchHistory(System.IAsyncResult result);
        
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexNewFolderRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexNewFolderResponse" +
            "")]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        SolraRexNewFolderResponse1 SolraRexNewFolder(SolraRexNewFolderRequest1 request);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexNewFolderRequest" +
            "", ReplyAction="http://www.jallavik.com/webservices/ContentServiceHttpPost/SolraRexNewFolderResponse" +
            "")]
        System.IAsyncResult BeginSolraRexNewFolder(SolraRexNewFolderRequest1 request, System.AsyncCallback callback, object asyncState);
        
        SolraRexNewFolderResponse1 EndSolraRexNewFolder(System.IAsyncResult result);
    }
}

#pragma warning restore 1591
