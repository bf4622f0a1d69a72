namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    using System.Xml.Serialization;

    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>, Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet {
        
        /// <summary>
        /// Lock-free add: retries until the field still holds the delegate the combined list was
        /// built from, so a concurrent add or remove on another thread is never lost. Mirrors the
        /// pattern the C# compiler emits for field-like events.
        /// </summary>
        private static void CombineEventHandler<TArgs>(ref System.EventHandler<TArgs> field, System.EventHandler<TArgs> value) {
            System.EventHandler<TArgs> current = field;
            System.EventHandler<TArgs> previous;
            do {
                previous = current;
                // Delegate.Combine returns a new invocation list and leaves previous untouched, so
                // readers holding the old list are unaffected. Combining with a null value yields
                // previous unchanged, and combining onto a null field yields value alone.
                System.EventHandler<TArgs> combined = (System.EventHandler<TArgs>)System.Delegate.Combine(previous, value);
                // CompareExchange stores combined only if field still equals previous and returns
                // what it actually held; a different result means another thread changed the list,
                // so the loop rebuilds from that newer value.
                current = System.Threading.Interlocked.CompareExchange(ref field, combined, previous);
            } while (current != previous);
        }
        
        /// <summary>
        /// Lock-free counterpart of CombineEventHandler with the same retry rule. Removing a
        /// handler that was never added leaves the list unchanged, and removing the last handler
        /// sets the field to null.
        /// </summary>
        private static void RemoveEventHandler<TArgs>(ref System.EventHandler<TArgs> field, System.EventHandler<TArgs> value) {
            System.EventHandler<TArgs> current = field;
            System.EventHandler<TArgs> previous;
            do {
                previous = current;
                // Delegate.Remove drops only the last occurrence of value, so a handler subscribed
                // twice must be removed twice before it stops being called.
                System.EventHandler<TArgs> remaining = (System.EventHandler<TArgs>)System.Delegate.Remove(previous, value);
                current = System.Threading.Interlocked.CompareExchange(ref field, remaining, previous);
            } while (current != previous);
        }
        
        /// <summary>
        /// Every completion event below follows one rule: add and remove go through the atomic
        /// helpers on its own backing field, so each event's handler list can be changed from any
        /// thread without a lock. Each event must keep a distinct field, since two events sharing
        /// one would raise each other's handlers.
        /// </summary>
        public event System.EventHandler<DeleteContentCompletedEventArgs1> DeleteContentCompleted {
            add { CombineEventHandler(ref this.pm, value); }
            remove { RemoveEventHandler(ref this.pm, value); }
        }
        
        public event System.EventHandler<DeleteFolderCompletedEventArgs1> DeleteFolderCompleted {
            add { CombineEventHandler(ref this.pn, value); }
            remove { RemoveEventHandler(ref this.pn, value); }
        }
        
        public event System.EventHandler<RenameContentCompletedEventArgs1> RenameContentCompleted {
            add { CombineEventHandler(ref this.po, value); }
            remove { RemoveEventHandler(ref this.po, value); }
        }
        
        public event System.EventHandler<ApproveContentCompletedEventArgs1> ApproveContentCompleted {
            add { CombineEventHandler(ref this.pp, value); }
            remove { RemoveEventHandler(ref this.pp, value); }
        }
        
        public event System.EventHandler<RestoreHistroyCompletedEventArgs1> RestoreHistroyCompleted {
            add { CombineEventHandler(ref this.pq, value); }
            remove { RemoveEventHandler(ref this.pq, value); }
        }
        
        public event System.EventHandler<DeclineContentCompletedEventArgs1> DeclineContentCompleted {
            add { CombineEventHandler(ref this.pr, value); }
            remove { RemoveEventHandler(ref this.pr, value); }
        }
        
        public event System.EventHandler<RenameFolderCompletedEventArgs1> RenameFolderCompleted {
            add { CombineEventHandler(ref this.ps, value); }
            remove { RemoveEventHandler(ref this.ps, value); }
        }

        public event System.EventHandler<MoveContentCompletedEventArgs1> MoveContentCompleted {
            add { CombineEventHandler(ref this.pt, value); }
            remove { RemoveEventHandler(ref this.pt, value); }
        }
        
        public event System.EventHandler<CopyContentCompletedEventArgs1> CopyContentCompleted {
            add { CombineEventHandler(ref this.pu, value); }
            remove { RemoveEventHandler(ref this.pu, value); }
        }
        
        public event System.EventHandler<CheckContentOutCompletedEventArgs1> CheckContentOutCompleted {
            add { CombineEventHandler(ref this.pv, value); }
            remove { RemoveEventHandler(ref this.pv, value); }
        }
        
        public event System.EventHandler<IsContentCheckedOutCompletedEventArgs1> IsContentCheckedOutCompleted {
            add { CombineEventHandler(ref this.pw, value); }
            remove { RemoveEventHandler(ref this.pw, value); }
        }
        
        public event System.EventHandler<CanAddToFolderCompletedEventArgs1> CanAddToFolderCompleted {
            add { CombineEventHandler(ref this.px, value); }
            remove { RemoveEventHandler(ref this.px, value); }
        }
        
        public event System.EventHandler<UndoCheckOutCompletedEventArgs1> UndoCheckOutCompleted {
            add { CombineEventHandler(ref this.py, value); }
            remove { RemoveEventHandler(ref this.py, value); }
        }
        
        public event System.EventHandler<PublishContentCompletedEventArgs1> PublishContentCompleted {
            add { CombineEventHandler(ref this.pz, value); }
            remove { RemoveEventHandler(ref this.pz, value); }
        }
        
        public event System.EventHandler<GetChildContentCompletedEventArgs1> GetChildContentCompleted {
            add { CombineEventHandler(ref this.qa, value); }
            remove { RemoveEventHandler(ref this.qa, value); }
        }
        
        /// <summary>
        /// Subscribe before starting the matching asynchronous call; a handler added after the
        /// operation completes is not called for that operation.
        /// </summary>
        public event System.EventHandler<DoLoginForUploadCompletedEventArgs1> DoLoginForUploadCompleted {
            add { CombineEventHandler(ref this.qb, value); }
            remove { RemoveEventHandler(ref this.qb, value); }
        }
        
        public event System.EventHandler<GetForumChildContentCompletedEventArgs1> GetForumChildContentCompleted {
            add { CombineEventHandler(ref this.qc, value); }
            remove { RemoveEventHandler(ref this.qc, value); }
        }
        
        public event System.EventHandler<RemoveTaskCompletedEventArgs1> RemoveTaskCompleted {
            add { CombineEventHandler(ref this.qd, value); }
            remove { RemoveEventHandler(ref this.qd, value); }
        }
        
        public event System.EventHandler<GetFavoritesContentCompletedEventArgs1> GetFavoritesContentCompleted {
            add { CombineEventHandler(ref this.qe, value); }
            remove { RemoveEventHandler(ref this.qe, value); }
        }
        
        public event System.EventHandler<GetAllLanguagesCompletedEventArgs1> GetAllLanguagesCompleted {
            add { CombineEventHandler(ref this.qf, value); }
            remove { RemoveEventHandler(ref this.qf, value); }
        }
        
        public event System.EventHandler<SolraRexGetAllLanguagesCompletedEventArgs1> SolraRexGetAllLanguagesCompleted {
            add { CombineEventHandler(ref this.qg, value); }
            remove { RemoveEventHandler(ref this.qg, value); }
        }

        public event System.EventHandler<QuickDeployContentCompletedEventArgs1> QuickDeployContentCompleted {
            add { CombineEventHandler(ref this.qh, value); }
            remove { RemoveEventHandler(ref this.qh, value); }
        }

        public event System.EventHandler<SolraRexGetChildFoldersCompletedEventArgs1> SolraRexGetChildFoldersCompleted {
            add { CombineEventHandler(ref this.qi, value); }
            remove { RemoveEventHandler(ref this.qi, value); }
        }
    }
}
