/*
 * Declares the completion events of a WCF client class, one part of a partial class that derives
 * from ClientBase and implements the ContentServiceHttpPost contract. Each of its 23 field-like
 * events carries its own typed argument class, so a handler receives results shaped for one
 * operation. Nothing in this part raises the events; they only hold the subscriber delegates that
 * the class's code can invoke.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    public partial class ContentServiceHttpPostClient : System.ServiceModel.ClientBase<ContentServiceHttpPost>, ContentServiceHttpPost {
        
        /// <summary>
        /// As a field-like event, its backing delegate stays null until a handler subscribes, so
        /// code raising it must check for null first; outside the class, code can only add or
        /// remove handlers.
        /// </summary>
        public event System.EventHandler<DeleteContentCompletedEventArgs2> DeleteContentCompleted;
        
        public event System.EventHandler<DeleteFolderCompletedEventArgs2> DeleteFolderCompleted;
        
        public event System.EventHandler<RenameContentCompletedEventArgs2> RenameContentCompleted;
        
        public event System.EventHandler<ApproveContentCompletedEventArgs2> ApproveContentCompleted;
        
        public event System.EventHandler<RestoreHistroyCompletedEventArgs2> RestoreHistroyCompleted;
        
        public event System.EventHandler<DeclineContentCompletedEventArgs2> DeclineContentCompleted;
        
        public event System.EventHandler<RenameFolderCompletedEventArgs2> RenameFolderCompleted;
        
        public event System.EventHandler<MoveContentCompletedEventArgs2> MoveContentCompleted;
        
        public event System.EventHandler<CopyContentCompletedEventArgs2> CopyContentCompleted;
        
        public event System.EventHandler<CheckContentOutCompletedEventArgs2> CheckContentOutCompleted;
        
        public event System.EventHandler<IsContentCheckedOutCompletedEventArgs2> IsContentCheckedOutCompleted;
        
        /// <summary>
        /// Typed arguments mean a subscriber needs no cast, but the handler signature must match
        /// this argument class exactly.
        /// </summary>
        public event System.EventHandler<CanAddToFolderCompletedEventArgs2> CanAddToFolderCompleted;
        
        public event System.EventHandler<UndoCheckOutCompletedEventArgs2> UndoCheckOutCompleted;
        
        public event System.EventHandler<PublishContentCompletedEventArgs2> PublishContentCompleted;
        
        public event System.EventHandler<GetChildContentCompletedEventArgs2> GetChildContentCompleted;
        
        public event System.EventHandler<DoLoginForUploadCompletedEventArgs2> DoLoginForUploadCompleted;
        
        public event System.EventHandler<GetForumChildContentCompletedEventArgs2> GetForumChildContentCompleted;
        
        public event System.EventHandler<RemoveTaskCompletedEventArgs2> RemoveTaskCompleted;
        
        public event System.EventHandler<GetFavoritesContentCompletedEventArgs2> GetFavoritesContentCompleted;
        
        public event System.EventHandler<GetAllLanguagesCompletedEventArgs2> GetAllLanguagesCompleted;
        
        public event System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs2> SolraRexGetAllLanguagesCompleted;
        
        public event System.EventHandler<QuickDeployContentCompletedEventArgs2> QuickDeployContentCompleted;

        /// <summary>
        /// Any part of the partial class can raise this event through its shared backing delegate.
        /// </summary>
        public event System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs2>
              SolraRexGetChildFoldersCompleted;
    }
}
