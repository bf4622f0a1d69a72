namespace Jallavik.WindowsServices.Core.ContentService {
    using System;
    using System.CodeDom.Compiler;
    using System.Web.Services;
    using System.Xml.Serialization;
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://www.jallavik.example/webservices/")]
    public enum TaxonomyType {
        
        /// <remarks/>
        Content,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://www.jallavik.example/webservices/")]
    public enum TemplateType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://www.jallavik.example/webservices/")]
    public enum TemplateSubType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        Workspace,
        
        /// <remarks/>
        Photos,
        
        /// <remarks/>
        Blog,
    }
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ApproveContentCompletedEventHandler(object sender, ApproveContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void AddContentCompletedEventHandler(object sender, AddContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void CanAddToFolderCompletedEventHandler(object sender, CanAddToFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void CheckContentOutCompletedEventHandler(object sender, CheckContentOutCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void CopyContentCompletedEventHandler(object sender, CopyContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DeclineContentCompletedEventHandler(object sender, DeclineContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DeleteContentCompletedEventHandler(object sender, DeleteContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DeleteFolderCompletedEventHandler(object sender, DeleteFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DoLoginCompletedEventHandler(object sender, DoLoginCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DoLoginForUploadCompletedEventHandler(object sender, DoLoginForUploadCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void DoLogoutCompletedEventHandler(object sender, DoLogoutCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetAllLanguagesCompletedEventHandler(object sender, SolraRexGetAllLanguagesCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetChildDocumentsCompletedEventHandler(object sender, SolraRexGetChildDocumentsCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetChildFoldersCompletedEventHandler(object sender, SolraRexGetChildFoldersCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetDocumentByAssetIDCompletedEventHandler(object sender, SolraRexGetDocumentByAssetIDCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetDocumentCompletedEventHandler(object sender, SolraRexGetDocumentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetDocumentQuicklinkCompletedEventHandler(object sender, SolraRexGetDocumentQuicklinkCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetFileExtensionsCompletedEventHandler(object sender, SolraRexGetFileExtensionsCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetFoldersAndDocumentsCompletedEventHandler(object sender, SolraRexGetFoldersAndDocumentsCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetHistoryCompletedEventHandler(object sender, SolraRexGetHistoryCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetParentIdCompletedEventHandler(object sender, SolraRexGetParentIdCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexGetSnippetCompletedEventHandler(object sender, SolraRexGetSnippetCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexNewFolderCompletedEventHandler(object sender, SolraRexNewFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexSearchHistoryCompletedEventHandler(object sender, SolraRexSearchHistoryCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SolraRexUserLoginCompletedEventHandler(object sender, SolraRexUserLoginCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetAllLanguagesCompletedEventHandler(object sender, GetAllLanguagesCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetChildContentCompletedEventHandler(object sender, GetChildContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetChildFoldersCompletedEventHandler(object sender, GetChildFoldersCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetContentCompletedEventHandler(object sender, GetContentCompletedEventArgs e);

    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetFavoritesContentCompletedEventHandler(object sender, GetFavoritesContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetFavoritesFolderCompletedEventHandler(object sender, GetFavoritesFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetFolderCompletedEventHandler(object sender, GetFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void GetForumChildContentCompletedEventHandler(object sender, GetForumChildContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void IsContentCheckedOutCompletedEventHandler(object sender, IsContentCheckedOutCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void MoveContentCompletedEventHandler(object sender, MoveContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void PublishContentCompletedEventHandler(object sender, PublishContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void QuickDeployContentCompletedEventHandler(object sender, QuickDeployContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void RemoveTaskCompletedEventHandler(object sender, RemoveTaskCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void RenameContentCompletedEventHandler(object sender, RenameContentCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void RenameFolderCompletedEventHandler(object sender, RenameFolderCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void RestoreHistroyCompletedEventHandler(object sender, RestoreHistroyCompletedEventArgs e);
    
    /// <remarks/>
    [GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void UndoCheckOutCompletedEventHandler(object sender, UndoCheckOutCompletedEventArgs e);
}
