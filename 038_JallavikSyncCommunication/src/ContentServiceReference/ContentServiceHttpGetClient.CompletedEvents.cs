/*
 * Gives the client's completion events add and remove accessors that are safe to call from several
 * threads at once. Each event keeps its subscribers in its own delegate field. Every accessor
 * passes that field by reference to one of two generic helpers. The helper builds a new delegate
 * and publishes it with a compare-and-swap loop, without taking a lock. A thread that loses a race
 * re-reads the field and tries again, so concurrent subscriptions do not overwrite each other's
 * handlers.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    using System.Xml.Serialization;

    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>, Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet {
        
        /// <summary>
        /// Appends value to the delegate stored in field without a lock. It retries until its write
        /// is based on the newest value in the field.
        /// </summary>
        private static void CombineEventHandler<TArgs>(ref System.EventHandler<TArgs> field, System.EventHandler<TArgs> value) {
            // The field is read once here. After that, the loop refreshes current from the value
            // CompareExchange reports, so it never reads the field a second time.
            System.EventHandler<TArgs> current = field;
            System.EventHandler<TArgs> previous;
            do {
                previous = current;
                // Delegate.Combine returns a new delegate and leaves previous as it was, so
                // threads already reading the field still see a complete list. A null previous
                // gives just value, and a null value gives previous.
                System.EventHandler<TArgs> combined = (System.EventHandler<TArgs>)System.Delegate.Combine(previous, value);
                // CompareExchange stores combined only if the field still holds previous, and it
                // returns what it found there. For example, thread A reads H1 and thread B stores
                // H1+H2 first. A's exchange then returns H1+H2, which differs from H1, so A
                // repeats the loop and stores H1+H2+H3.
                current = System.Threading.Interlocked.CompareExchange(ref field, combined, previous);
            } while (current != previous);
        }
        
        /// <summary>
        /// Works like CombineEventHandler but removes value from the list. The same retry loop
        /// protects a removal that races with other adds or removes.
        /// </summary>
        private static void RemoveEventHandler<TArgs>(ref System.EventHandler<TArgs> field, System.EventHandler<TArgs> value) {
            System.EventHandler<TArgs> current = field;
            System.EventHandler<TArgs> previous;
            do {
                previous = current;
                // Delegate.Remove takes out the last occurrence of value's invocation list. If
                // value is not subscribed, it returns previous itself, so the exchange writes the
                // same delegate and the loop ends after one pass. Removing the only handler leaves
                // null.
                System.EventHandler<TArgs> remaining = (System.EventHandler<TArgs>)System.Delegate.Remove(previous, value);
                // If another thread changed the field in the meantime, the loop repeats the
                // removal against that newer list, so that thread's change is kept.
                current = System.Threading.Interlocked.CompareExchange(ref field, remaining, previous);
            } while (current != previous);
        }
        
        /// <summary>
        /// Every event below follows this shape: add and remove go to the helpers with the event's
        /// own backing field. The helpers cannot tell one field from another, so pairing an event
        /// with the wrong field would deliver its handlers to a different operation.
        /// </summary>
        public event System.EventHandler<DeleteContentCompletedEventArgs1> DeleteContentCompleted {
            add { CombineEventHandler(ref this.deleteContentCompleted, value); }
            remove { RemoveEventHandler(ref this.deleteContentCompleted, value); }
        }
        
        public event System.EventHandler<DeleteFolderCompletedEventArgs1> DeleteFolderCompleted {
            add { CombineEventHandler(ref this.deleteFolderCompleted, value); }
            remove { RemoveEventHandler(ref this.deleteFolderCompleted, value); }
        }
        
        public event System.EventHandler<RenameContentCompletedEventArgs1> RenameContentCompleted {
            add { CombineEventHandler(ref this.renameContentCompleted, value); }
            remove { RemoveEventHandler(ref this.renameContentCompleted, value); }
        }
        
        public event System.EventHandler<ApproveContentCompletedEventArgs1> ApproveContentCompleted {
            add { CombineEventHandler(ref this.approveContentCompleted, value); }
            remove { RemoveEventHandler(ref this.approveContentCompleted, value); }
        }
        
        public event System.EventHandler<RestoreHistroyCompletedEventArgs1> RestoreHistroyCompleted {
            add { CombineEventHandler(ref this.restoreHistroyCompleted, value); }
            remove { RemoveEventHandler(ref this.restoreHistroyCompleted, value); }
        }
        
        public event System.EventHandler<DeclineContentCompletedEventArgs1> DeclineContentCompleted {
            add { CombineEventHandler(ref this.declineContentCompleted, value); }
            remove { RemoveEventHandler(ref this.declineContentCompleted, value); }
        }
        
        public event System.EventHandler<RenameFolderCompletedEventArgs1> RenameFolderCompleted {
            add { CombineEventHandler(ref this.renameFolderCompleted, value); }
            remove { RemoveEventHandler(ref this.renameFolderCompleted, value); }
        }

        /// <summary>
        /// Subscribing the same handler twice makes it run twice. A single removal then drops only
        /// one of those copies, because Delegate.Remove removes one occurrence at a time.
        /// </summary>
        public event System.EventHandler<MoveContentCompletedEventArgs1> MoveContentCompleted {
            add { CombineEventHandler(ref this.moveContentCompleted, value); }
            remove { RemoveEventHandler(ref this.moveContentCompleted, value); }
        }
        
        public event System.EventHandler<CopyContentCompletedEventArgs1> CopyContentCompleted {
            add { CombineEventHandler(ref this.copyContentCompleted, value); }
            remove { RemoveEventHandler(ref this.copyContentCompleted, value); }
        }
        
        public event System.EventHandler<CheckContentOutCompletedEventArgs1> CheckContentOutCompleted {
            add { CombineEventHandler(ref this.checkContentOutCompleted, value); }
            remove { RemoveEventHandler(ref this.checkContentOutCompleted, value); }
        }
        
        public event System.EventHandler<IsContentCheckedOutCompletedEventArgs1> IsContentCheckedOutCompleted {
            add { CombineEventHandler(ref this.isContentCheckedOutCompleted, value); }
            remove { RemoveEventHandler(ref this.isContentCheckedOutCompleted, value); }
        }
        
        public event System.EventHandler<CanAddToFolderCompletedEventArgs1> CanAddToFolderCompleted {
            add { CombineEventHandler(ref this.canAddToFolderCompleted, value); }
            remove { RemoveEventHandler(ref this.canAddToFolderCompleted, value); }
        }
        
        public event System.EventHandler<UndoCheckOutCompletedEventArgs1> UndoCheckOutCompleted {
            add { CombineEventHandler(ref this.undoCheckOutCompleted, value); }
            remove { RemoveEventHandler(ref this.undoCheckOutCompleted, value); }
        }
        
        public event System.EventHandler<PublishContentCompletedEventArgs1> PublishContentCompleted {
            add { CombineEventHandler(ref this.publishContentCompleted, value); }
            remove { RemoveEventHandler(ref this.publishContentCompleted, value); }
        }
        
        /// <summary>
        /// Add and remove here touch only getChildContentCompleted. Handlers subscribed to
        /// GetForumChildContentCompleted live in a separate field and are not affected.
        /// </summary>
        public event System.EventHandler<GetChildContentCompletedEventArgs1> GetChildContentCompleted {
            add { CombineEventHandler(ref this.getChildContentCompleted, value); }
            remove { RemoveEventHandler(ref this.getChildContentCompleted, value); }
        }
        
        public event System.EventHandler<DoLoginForUploadCompletedEventArgs1> DoLoginForUploadCompleted {
            add { CombineEventHandler(ref this.doLoginForUploadCompleted, value); }
            remove { RemoveEventHandler(ref this.doLoginForUploadCompleted, value); }
        }
        
        public event System.EventHandler<GetForumChildContentCompletedEventArgs1> GetForumChildContentCompleted {
            add { CombineEventHandler(ref this.getForumChildContentCompleted, value); }
            remove { RemoveEventHandler(ref this.getForumChildContentCompleted, value); }
        }
        
        public event System.EventHandler<RemoveTaskCompletedEventArgs1> RemoveTaskCompleted {
            add { CombineEventHandler(ref this.removeTaskCompleted, value); }
            remove { RemoveEventHandler(ref this.removeTaskCompleted, value); }
        }
        
        public event System.EventHandler<GetFavoritesContentCompletedEventArgs1> GetFavoritesContentCompleted {
            add { CombineEventHandler(ref this.getFavoritesContentCompleted, value); }
            remove { RemoveEventHandler(ref this.getFavoritesContentCompleted, value); }
        }
        
        public event System.EventHandler<GetAllLanguagesCompletedEventArgs1> GetAllLanguagesCompleted {
            add { CombineEventHandler(ref this.getAllLanguagesCompleted, value); }
            remove { RemoveEventHandler(ref this.getAllLanguagesCompleted, value); }
        }
        
        /// <summary>
        /// SolraRexGetAllLanguagesCompleted keeps its own field, separate from
        /// GetAllLanguagesCompleted. Subscribing to one does not deliver the other's completions.
        /// </summary>
        public event System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs1> SolraRexGetAllLanguagesCompleted {
            add { CombineEventHandler(ref this.solraRexGetAllLanguagesCompleted, value); }
            remove { RemoveEventHandler(ref this.solraRexGetAllLanguagesCompleted, value); }
        }

        public event System.EventHandler<QuickDeployContentCompletedEventArgs1> QuickDeployContentCompleted {
            add { CombineEventHandler(ref this.quickDeployContentCompleted, value); }
            remove { RemoveEventHandler(ref this.quickDeployContentCompleted, value); }
        }

        /// <summary>
        /// A new event added after this one needs its own delegate field passed to both helpers.
        /// Without it, the event would not share this lock-free protection.
        /// </summary>
        public event System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs1> SolraRexGetChildFoldersCompleted {
            add { CombineEventHandler(ref this.solraRexGetChildFoldersCompleted, value); }
            remove { RemoveEventHandler(ref this.solraRexGetChildFoldersCompleted, value); }
        }
    }
}
