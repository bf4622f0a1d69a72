namespace Jallavik.Sync.Communication.ContentServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ServiceModel.ServiceContractAttribute(Namespace="http://www.jallavik.com/webservices/", ConfigurationName="ContentServiceReference.ContentServiceSoap")]
    public interface ContentServiceSoap {
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DoLogin", ReplyAction="*")]
        bool DoLogin();

        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DoLogin", ReplyAction="*")]
        System.IAsyncResult BeginDoLogin(System.AsyncCallback callback, object asyncState);

        bool EndDoLogin(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/FirePreSyncStrategies", ReplyAction="*")]
        void FirePreSyncStrategies();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/FirePreSyncStrategies", ReplyAction="*")]
        System.IAsyncResult BeginFirePreSyncStrategies(System.AsyncCallback callback, object asyncState);
        
        void EndFirePreSyncStrategies(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DoLogout", ReplyAction="*")]
        bool DoLogout();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DoLogout", ReplyAction="*")]
        System.IAsyncResult BeginDoLogout(System.AsyncCallback callback, object asyncState);
        
        bool EndDoLogout(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetContent", ReplyAction="*")]
        ContentReturn GetContent(long id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetContent", ReplyAction="*")]
        System.IAsyncResult BeginGetContent(long id, int language, System.AsyncCallback callback, object asyncState);
        
        ContentReturn EndGetContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetFolder", ReplyAction="*")]
        FolderReturn GetFolder(long id, bool root);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetFolder", ReplyAction="*")]
        System.IAsyncResult BeginGetFolder(long id, bool root, System.AsyncCallback callback, object asyncState);
        
        FolderReturn EndGetFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetChildFolders", ReplyAction="*")]
        FolderReturn[] GetChildFolders(long folderId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetChildFolders", ReplyAction="*")]
        System.IAsyncResult BeginGetChildFolders(long folderId, System.AsyncCallback callback, object asyncState);
        
        FolderReturn[] EndGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetFavoritesFolder", ReplyAction="*")]
        FolderData[] GetFavoritesFolder(string folderList);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetFavoritesFolder", ReplyAction="*")]
        System.IAsyncResult BeginGetFavoritesFolder(string folderList, System.AsyncCallback callback, object asyncState);
        
        FolderData[] EndGetFavoritesFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/AddContent", ReplyAction="*")]
        bool AddContent(string title, string comment, string html, string summary, long FolderId, long ContentID);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/AddContent", ReplyAction="*")]
        System.IAsyncResult BeginAddContent(string title, string comment, string html, string summary, long FolderId, long ContentID, System.AsyncCallback callback, object asyncState);
        
        bool EndAddContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DeleteContent", ReplyAction="*")]
        bool DeleteContent(long Id, long fId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DeleteContent", ReplyAction="*")]
        System.IAsyncResult BeginDeleteContent(long Id, long fId, System.AsyncCallback callback, object asyncState);
        
        bool EndDeleteContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DeleteFolder", ReplyAction="*")]
        bool DeleteFolder(long Id);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DeleteFolder", ReplyAction="*")]
        System.IAsyncResult BeginDeleteFolder(long Id, System.AsyncCallback callback, object asyncState);
        
        bool EndDeleteFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/RenameContent", ReplyAction="*")]
        ContentData RenameContent(long Id, string Title);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/RenameContent", ReplyAction="*")]
        System.IAsyncResult BeginRenameContent(long Id, string Title, System.AsyncCallback callback, object asyncState);
        
        ContentData EndRenameContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/ApproveContent", ReplyAction="*")]
        bool ApproveContent(long Id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/ApproveContent", ReplyAction="*")]
        System.IAsyncResult BeginApproveContent(long Id, int language, System.AsyncCallback callback, object asyncState);
        
        bool EndApproveContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/RestoreHistroy", ReplyAction="*")]
        bool RestoreHistroy(string Id, string HistoryId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/RestoreHistroy", ReplyAction="*")]
        System.IAsyncResult BeginRestoreHistroy(string Id, string HistoryId, System.AsyncCallback callback, object asyncState);
        
        bool EndRestoreHistroy(System.IAsyncResult result);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DeclineContent", ReplyAction="*")]
        bool DeclineContent(long Id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DeclineContent", ReplyAction="*")]
        System.IAsyncResult BeginDeclineContent(long Id, int language, System.AsyncCallback callback, object asyncState);
        
        bool EndDeclineContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/RenameFolder", ReplyAction="*")]
        bool RenameFolder(long Id, string Title);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/RenameFolder", ReplyAction="*")]
        System.IAsyncResult BeginRenameFolder(long Id, string Title, System.AsyncCallback callback, object asyncState);
        
        bool EndRenameFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/MoveContent", ReplyAction="*")]
        ContentData MoveContent(long Id, long Folder);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/MoveContent", ReplyAction="*")]
        System.IAsyncResult BeginMoveContent(long Id, long Folder, System.AsyncCallback callback, object asyncState);
        
        ContentData EndMoveContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/CopyContent", ReplyAction="*")]
        ContentData CopyContent(long Id, long Folder);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/CopyContent", ReplyAction="*")]
        System.IAsyncResult BeginCopyContent(long Id, long Folder, System.AsyncCallback callback, object asyncState);
        
        ContentData EndCopyContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/CheckContentOut", ReplyAction="*")]
        bool CheckContentOut(long Id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/CheckContentOut", ReplyAction="*")]
        System.IAsyncResult BeginCheckContentOut(long Id, int language, System.AsyncCallback callback, object asyncState);
        
        bool EndCheckContentOut(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/IsContentCheckedOut", ReplyAction="*")]
        bool IsContentCheckedOut(long Id);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/IsContentCheckedOut", ReplyAction="*")]
        System.IAsyncResult BeginIsContentCheckedOut(long Id, System.AsyncCallback callback, object asyncState);
        
        bool EndIsContentCheckedOut(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/CanAddToFolder", ReplyAction="*")]
        bool CanAddToFolder(long folderId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/CanAddToFolder", ReplyAction="*")]
        System.IAsyncResult BeginCanAddToFolder(long folderId, System.AsyncCallback callback, object asyncState);
        
        bool EndCanAddToFolder(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/UndoCheckOut", ReplyAction="*")]
        bool UndoCheckOut(long Id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/UndoCheckOut", ReplyAction="*")]
        System.IAsyncResult BeginUndoCheckOut(long Id, int language, System.AsyncCallback callback, object asyncState);
        
        bool EndUndoCheckOut(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/PublishContent", ReplyAction="*")]
        bool PublishContent(long Id, long FolderId, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/PublishContent", ReplyAction="*")]
        System.IAsyncResult BeginPublishContent(long Id, long FolderId, int language, System.AsyncCallback callback, object asyncState);
        
        bool EndPublishContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetChildContent", ReplyAction="*")]
        ChildContentReturn[] GetChildContent(long folderId, int language, bool summary, int currentPage);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetChildContent", ReplyAction="*")]
        System.IAsyncResult BeginGetChildContent(long folderId, int language, bool summary, int currentPage, System.AsyncCallback callback, object asyncState);
        
        ChildContentReturn[] EndGetChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/DoLoginForUpload", ReplyAction="*")]
        LoginUpload DoLoginForUpload(string fileName, long folderId, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/DoLoginForUpload", ReplyAction="*")]
        System.IAsyncResult BeginDoLoginForUpload(string fileName, long folderId, int language, System.AsyncCallback callback, object asyncState);
        
        LoginUpload EndDoLoginForUpload(System.IAsyncResult result);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetForumChildContent", ReplyAction="*")]
        ForumContentReturn[] GetForumChildContent(long folderId, int language, int type, int currentPage);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetForumChildContent", ReplyAction="*")]
        System.IAsyncResult BeginGetForumChildContent(long folderId, int language, int type, int currentPage, System.AsyncCallback callback, object asyncState);
        
        ForumContentReturn[] EndGetForumChildContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/RemoveTask", ReplyAction="*")]
        bool RemoveTask(string taskId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/RemoveTask", ReplyAction="*")]
        System.IAsyncResult BeginRemoveTask(string taskId, System.AsyncCallback callback, object asyncState);
        
        bool EndRemoveTask(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetFavoritesContent", ReplyAction="*")]
        ChildContentReturn[] GetFavoritesContent(string contentList, int language, bool summary);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetFavoritesContent", ReplyAction="*")]
        System.IAsyncResult BeginGetFavoritesContent(string contentList, int language, bool summary, System.AsyncCallback callback, object asyncState);
        
        ChildContentReturn[] EndGetFavoritesContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/GetAllLanguages", ReplyAction="*")]
        LanguageData[] GetAllLanguages();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/GetAllLanguages", ReplyAction="*")]
        System.IAsyncResult BeginGetAllLanguages(System.AsyncCallback callback, object asyncState);
        
        LanguageData[] EndGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetAllLanguages", ReplyAction="*")]
        LD[] SolraRexGetAllLanguages();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetAllLanguages", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetAllLanguages(System.AsyncCallback callback, object asyncState);
        
        LD[] EndSolraRexGetAllLanguages(System.IAsyncResult result);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/QuickDeployContent", ReplyAction="*")]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        bool QuickDeployContent(string contentIDs);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/QuickDeployContent", ReplyAction="*")]
        System.IAsyncResult BeginQuickDeployContent(string contentIDs, System.AsyncCallback callback, object asyncState);
        
        bool EndQuickDeployContent(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetChildFolders", ReplyAction="*")]
        OFR[] SolraRexGetChildFolders(string folderId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetChildFolders", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetChildFolders(string folderId, System.AsyncCallback callback, object asyncState);
        
        OFR[] EndSolraRexGetChildFolders(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetChildDocuments", ReplyAction="*")]
        ODR[] SolraRexGetChildDocuments(string folderId, string extensions);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetChildDocuments", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetChildDocuments(string folderId, string extensions, System.AsyncCallback callback, object asyncState);
        
        ODR[] EndSolraRexGetChildDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetFoldersAndDocuments", ReplyAction="*")]
        OFD[] SolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetFoldersAndDocuments", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetFoldersAndDocuments(string folderId, string extensions, string languageId, System.AsyncCallback callback, object asyncState);
        
        OFD[] EndSolraRexGetFoldersAndDocuments(System.IAsyncResult result);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetDocument", ReplyAction="*")]
        OFD SolraRexGetDocument(string folderId, string filename, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetDocument", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetDocument(string folderId, string filename, int language, System.AsyncCallback callback, object asyncState);
        
        OFD EndSolraRexGetDocument(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetDocumentByAssetID", ReplyAction="*")]
        OFD SolraRexGetDocumentByAssetID(string aId, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetDocumentByAssetID", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetDocumentByAssetID(string aId, int language, System.AsyncCallback callback, object asyncState);
        
        OFD EndSolraRexGetDocumentByAssetID(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetDocumentQuicklink", ReplyAction="*")]
        string SolraRexGetDocumentQuicklink(string cId, string fId, string language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetDocumentQuicklink", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetDocumentQuicklink(string cId, string fId, string language, System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexGetDocumentQuicklink(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetFileExtensions", ReplyAction="*")]
        string SolraRexGetFileExtensions();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetFileExtensions", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetFileExtensions(System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexGetFileExtensions(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetSnippet", ReplyAction="*")]
        string SolraRexGetSnippet();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetSnippet", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetSnippet(System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexGetSnippet(System.IAsyncResult result);
        
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetParentId", ReplyAction="*")]
        string SolraRexGetParentId(string folderId);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetParentId", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetParentId(string folderId, System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexGetParentId(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexUserLogin", ReplyAction="*")]
        string SolraRexUserLogin();
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexUserLogin", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexUserLogin(System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexUserLogin(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexGetHistory", ReplyAction="*")]
        HIS[] SolraRexGetHistory(string id, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexGetHistory", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexGetHistory(string id, int language, System.AsyncCallback callback, object asyncState);
        
        HIS[] EndSolraRexGetHistory(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexSearchHistory", ReplyAction="*")]
        HIS[] SolraRexSearchHistory(string id, string assetId, string searchText, int language);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexSearchHistory", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexSearchHistory(string id, string assetId, string searchText, int language, System.AsyncCallback callback, object asyncState);
        
        HIS[] EndSolraRexSearchHistory(System.IAsyncResult result);
        
        [System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults=true)]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentMetaData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfContentBaseData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfTemplateData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfPermissionData))]
        [System.ServiceModel.ServiceKnownTypeAttribute(typeof(Jallavik.Sync.Communication.ContentServiceReference.BaseDataOfFolderData))]
        [System.ServiceModel.OperationContractAttribute(Action="http://www.jallavik.com/webservices/SolraRexNewFolder", ReplyAction="*")]
        string SolraRexNewFolder(string id, string title);
        
        [System.ServiceModel.OperationContractAttribute(AsyncPattern=true, Action="http://www.jallavik.com/webservices/SolraRexNewFolder", ReplyAction="*")]
        System.IAsyncResult BeginSolraRexNewFolder(string id, string title, System.AsyncCallback callback, object asyncState);
        
        string EndSolraRexNewFolder(System.IAsyncResult result);
    }
}
