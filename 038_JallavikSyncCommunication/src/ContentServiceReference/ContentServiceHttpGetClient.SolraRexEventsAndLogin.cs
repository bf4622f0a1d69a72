/*
 * Calls a remote content service through the platform's WCF `ClientBase` proxy. It offers
 * lock-free subscribe and unsubscribe for a set of completion events, and four operations (login,
 * pre-sync strategies, logout and content fetch), each in synchronous, Begin/End and event-based
 * async forms. Each public form builds a request message and casts `this` to
 * `ContentServiceHttpGet` so that it reaches the explicit interface member, which forwards to
 * `base.Channel`; the caller gets back only one member of the response message. The event-based
 * forms hand three lazily created delegates to `ClientBase.InvokeAsync`: a begin adapter, an end
 * adapter that packs the result into an `object[]`, and a completion callback that raises the
 * matching event. Apart from the event backing fields, the only per-instance state is those cached
 * delegates, which are reused by every later call of the same operation.
 */
namespace Jallavik.Sync.Communication.ContentServiceReference {
    #pragma warning disable 1591

    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<ContentServiceHttpGet>, ContentServiceHttpGet {
        /// <summary>
        /// Subscription goes through a compare-and-swap retry loop on the backing field rather than
        /// a lock, so two threads adding handlers at once cannot lose either one. Example: thread A
        /// reads list L and builds L+a while thread B swaps in L+b first. A's `CompareExchange`
        /// then finds L+b instead of L, stores nothing and returns L+b. A retries from L+b and
        /// stores L+b+a.
        /// </summary>
        public event System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> SolraRexGetChildDocumentsCompleted {
            add {
                // Snapshot of the current invocation list; it is null while nothing is subscribed.
                System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler = solraRexGetChildDocumentsCompleted;
                System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    // Builds a new combined delegate and leaves the stored one untouched, because
                    // delegates are immutable. Combining with a null value returns the snapshot
                    // itself, so adding null changes nothing.
                    System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    // Stores `handler3` only if the field still holds `handler2`, and always
                    // returns what the field held before the call. The loop below ends when that
                    // returned value is the snapshot this pass was based on.
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetChildDocumentsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            // Same retry loop as `add`, but it takes the handler out of the list. Removing a
            // handler that was never added leaves the list unchanged and still completes in one
            // pass. Removing the only handler stores null.
            remove {
                System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler = solraRexGetChildDocumentsCompleted;
                System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    // `Delegate.Remove` takes out the last occurrence of `value`'s invocation
                    // list. A handler subscribed twice therefore needs two removals before it
                    // stops being called.
                    System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetChildDocumentsCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetChildDocumentsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// This event and every event below use the same compare-exchange loop as
        /// SolraRexGetChildDocumentsCompleted. Each has its own backing field, so subscribing to
        /// one never retries because of another.
        /// </summary>
        public event System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> SolraRexGetFoldersAndDocumentsCompleted {
            // Adds `value` with the same snapshot, combine and compare-exchange steps, and retries
            // until no other thread changed `solraRexGetFoldersAndDocumentsCompleted` in between.
            add {
                System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler = solraRexGetFoldersAndDocumentsCompleted;
                System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetFoldersAndDocumentsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            // Takes `value` out through the same loop. The field becomes null once the last
            // handler is gone.
            remove {
                System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler = solraRexGetFoldersAndDocumentsCompleted;
                System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetFoldersAndDocumentsCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetFoldersAndDocumentsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// The event argument type `SolraRexGetDocumentCompletedEventArgs1` is what tells this
        /// event apart from its neighbours. The accessors differ only in that type and in the
        /// backing field they swap.
        /// </summary>
        public event System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> SolraRexGetDocumentCompleted {
            add {
                System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler = solraRexGetDocumentCompleted;
                System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler = solraRexGetDocumentCompleted;
                System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Subscribers receive `SolraRexGetDocumentByAssetIDCompletedEventArgs1`. The list lives in
        /// `solraRexGetDocumentByAssetIDCompleted` and is changed only by these two accessors.
        /// </summary>
        public event System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> SolraRexGetDocumentByAssetIDCompleted {
            add {
                System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler = solraRexGetDocumentByAssetIDCompleted;
                System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentByAssetIDCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler = solraRexGetDocumentByAssetIDCompleted;
                System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentByAssetIDCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentByAssetIDCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Accessors for `solraRexGetDocumentQuicklinkCompleted`. A retry happens only when another
        /// thread changed this same field between the read and the compare-exchange.
        /// </summary>
        public event System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> SolraRexGetDocumentQuicklinkCompleted {
            add {
                System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler = solraRexGetDocumentQuicklinkCompleted;
                System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentQuicklinkCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler = solraRexGetDocumentQuicklinkCompleted;
                System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetDocumentQuicklinkCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetDocumentQuicklinkCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Subscription list for `SolraRexGetFileExtensionsCompletedEventArgs1` handlers, kept in
        /// `solraRexGetFileExtensionsCompleted`.
        /// </summary>
        public event System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> SolraRexGetFileExtensionsCompleted {
            add {
                System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler = solraRexGetFileExtensionsCompleted;
                System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetFileExtensionsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler = solraRexGetFileExtensionsCompleted;
                System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetFileExtensionsCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetFileExtensionsCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Snippet completion event. Its add and remove use the same lock-free loop on
        /// `solraRexGetSnippetCompleted`.
        /// </summary>
        public event System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> SolraRexGetSnippetCompleted {
            add {
                System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler = solraRexGetSnippetCompleted;
                System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetSnippetCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetSnippetCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler = solraRexGetSnippetCompleted;
                System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetSnippetCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetSnippetCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetSnippetCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Parent-id completion event. A null `value` passed to either accessor leaves
        /// `solraRexGetParentIdCompleted` as it was.
        /// </summary>
        public event System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> SolraRexGetParentIdCompleted {
            add {
                System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler = solraRexGetParentIdCompleted;
                System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetParentIdCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetParentIdCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler = solraRexGetParentIdCompleted;
                System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetParentIdCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetParentIdCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetParentIdCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Login completion event for the SolraRex operations. It is separate from
        /// `DoLoginCompleted`, which `OnDoLoginCompleted` raises further down.
        /// </summary>
        public event System.EventHandler<SolraRexUserLoginCompletedEventArgs1> SolraRexUserLoginCompleted {
            add {
                System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler = solraRexUserLoginCompleted;
                System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexUserLoginCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexUserLoginCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler = solraRexUserLoginCompleted;
                System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexUserLoginCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexUserLoginCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexUserLoginCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// History completion event, backed by `solraRexGetHistoryCompleted`.
        /// </summary>
        public event System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> SolraRexGetHistoryCompleted {
            add {
                System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler = solraRexGetHistoryCompleted;
                System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetHistoryCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetHistoryCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler = solraRexGetHistoryCompleted;
                System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexGetHistoryCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexGetHistoryCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexGetHistoryCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Search-history completion event, backed by `solraRexSearchHistoryCompleted`.
        /// </summary>
        public event System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> SolraRexSearchHistoryCompleted {
            add {
                System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler = solraRexSearchHistoryCompleted;
                System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexSearchHistoryCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler = solraRexSearchHistoryCompleted;
                System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexSearchHistoryCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexSearchHistoryCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// New-folder completion event, backed by `solraRexNewFolderCompleted`.
        /// </summary>
        public event System.EventHandler<SolraRexNewFolderCompletedEventArgs1> SolraRexNewFolderCompleted {
            add {
                System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler = solraRexNewFolderCompleted;
                System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexNewFolderCompletedEventArgs1>)(System.Delegate.Combine(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexNewFolderCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
            remove {
                System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler = solraRexNewFolderCompleted;
                System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler2;
                do {
                    handler2 = handler;
                    System.EventHandler<SolraRexNewFolderCompletedEventArgs1> handler3 = ((System.EventHandler<SolraRexNewFolderCompletedEventArgs1>)(System.Delegate.Remove(handler2, value)));
                    handler = System.Threading.Interlocked.CompareExchange(ref solraRexNewFolderCompleted, handler3, handler2);
                }
                while ((object)handler != (object)handler2);
            }
        }

        /// <summary>
        /// Explicit interface implementation that passes the message straight to the channel.
        /// Service errors or communication failures raised by the channel reach the caller
        /// unchanged.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginResponse ContentServiceHttpGet.DoLogin(DoLoginRequest request) {
            return base.Channel.DoLogin(request);
        }
        
        /// <summary>
        /// Synchronous login. It sends a request with no fields set and blocks until the response
        /// arrives, then returns only its `boolean` member.
        /// </summary>
        public bool DoLogin() {
            DoLoginRequest inValue = new DoLoginRequest();
            // The cast is needed because the message-based `DoLogin` is an explicit interface
            // member, which is reachable only through the interface type.
            DoLoginResponse retVal = ((ContentServiceHttpGet)(this)).DoLogin(inValue);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Starts the message-based call on the channel. `callback` and `asyncState` pass through
        /// untouched so that the caller can match the completion to this call.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginDoLogin(DoLoginRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogin(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form of the parameterless login. It wraps an empty request and returns the
        /// channel's `IAsyncResult`, which must later be passed to `EndDoLogin`.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogin(System.AsyncCallback callback, object asyncState) {
            DoLoginRequest inValue = new DoLoginRequest();
            return ((ContentServiceHttpGet)(this)).BeginDoLogin(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call started by `BeginDoLogin`. Any service error from the call
        /// surfaces here, not in the Begin step.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLoginResponse ContentServiceHttpGet.EndDoLogin(System.IAsyncResult result) {
            return base.Channel.EndDoLogin(result);
        }
        
        /// <summary>
        /// Unwraps the login result. Without the interface cast, `EndDoLogin(result)` would resolve
        /// to this same public method, because both have the same parameter list, and would recurse
        /// until the stack overflowed.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogin(System.IAsyncResult result) {
            DoLoginResponse retVal = ((ContentServiceHttpGet)(this)).EndDoLogin(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Begin adapter for `InvokeAsync`. It ignores `inValues`, which `DoLoginAsync` passes as
        /// null because login takes no arguments.
        /// </summary>
        private System.IAsyncResult OnBeginDoLogin(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginDoLogin(callback, asyncState);
        }
        
        /// <summary>
        /// End adapter. It packs the boolean into a one-element array, which `InvokeAsync` later
        /// exposes as `e.Results`, so index 0 holds the login result.
        /// </summary>
        private object[] OnEndDoLogin(System.IAsyncResult result) {
            bool retVal = this.EndDoLogin(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs on the completion path that `InvokeAsync` chooses. Results, errors and cancellation
        /// are delivered only through `DoLoginCompleted`, so a call made with no subscriber drops
        /// its outcome.
        /// </summary>
        private void OnDoLoginCompleted(object state) {
            if ((this.DoLoginCompleted != null)) {
                // `state` is always the completion arguments built by `InvokeAsync`. `e.Error`
                // carries a failure here instead of it being thrown.
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DoLoginCompleted(this, new DoLoginCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Event-based login with no user state; `DoLoginCompleted` cannot tell calls made this way
        /// apart.
        /// </summary>
        public void DoLoginAsync() {
            this.DoLoginAsync(null);
        }
        
        /// <summary>
        /// Creates the three adapter delegates on first use and caches them in fields, so repeated
        /// calls allocate none. `userState` is returned to the handler through the event arguments.
        /// </summary>
        public void DoLoginAsync(object userState) {
            if ((this.onBeginDoLoginDelegate == null)) {
                this.onBeginDoLoginDelegate = new BeginOperationDelegate(this.OnBeginDoLogin);
            }
            if ((this.onEndDoLoginDelegate == null)) {
                this.onEndDoLoginDelegate = new EndOperationDelegate(this.OnEndDoLogin);
            }
            if ((this.onDoLoginCompletedDelegate == null)) {
                this.onDoLoginCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLoginCompleted);
            }
            // The null argument is the `inValues` array. Login has no inputs, so `OnBeginDoLogin`
            // receives null and does not read it.
            base.InvokeAsync(this.onBeginDoLoginDelegate, null, this.onEndDoLoginDelegate, this.onDoLoginCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the pre-sync strategies request to the channel. The response message carries
        /// nothing that the public wrappers read.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        FirePreSyncStrategiesResponse ContentServiceHttpGet.FirePreSyncStrategies(FirePreSyncStrategiesRequest request) {
            return base.Channel.FirePreSyncStrategies(request);
        }
        
        /// <summary>
        /// Blocks until the service answers and returns nothing. Success means only that no
        /// exception was thrown.
        /// </summary>
        public void FirePreSyncStrategies() {
            FirePreSyncStrategiesRequest inValue = new FirePreSyncStrategiesRequest();
            ((ContentServiceHttpGet)(this)).FirePreSyncStrategies(inValue);
        }
        
        /// <summary>
        /// Starts the channel call. The returned `IAsyncResult` must be handed to
        /// `EndFirePreSyncStrategies`.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginFirePreSyncStrategies(FirePreSyncStrategiesRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginFirePreSyncStrategies(request, callback, asyncState);
        }
        
        /// <summary>
        /// Wraps an empty request and starts the operation. No result comes back, only completion
        /// or an error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginFirePreSyncStrategies(System.AsyncCallback callback, object asyncState) {
            FirePreSyncStrategiesRequest inValue = new FirePreSyncStrategiesRequest();
            return ((ContentServiceHttpGet)(this)).BeginFirePreSyncStrategies(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel call and hands back its response message, which the public
        /// `EndFirePreSyncStrategies` discards.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        FirePreSyncStrategiesResponse ContentServiceHttpGet.EndFirePreSyncStrategies(System.IAsyncResult result) {
            return base.Channel.EndFirePreSyncStrategies(result);
        }
        
        /// <summary>
        /// Calling this is still required even though it returns nothing, because it is the step
        /// where a failed call raises its error.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public void EndFirePreSyncStrategies(System.IAsyncResult result) {
            ((ContentServiceHttpGet)(this)).EndFirePreSyncStrategies(result);
        }
        
        /// <summary>
        /// Begin adapter for `InvokeAsync`. It ignores `inValues`, since this operation has no
        /// inputs.
        /// </summary>
        private System.IAsyncResult OnBeginFirePreSyncStrategies(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginFirePreSyncStrategies(callback, asyncState);
        }
        
        /// <summary>
        /// Returns null rather than an array because there is no result value.
        /// `OnFirePreSyncStrategiesCompleted` therefore builds arguments without `Results`.
        /// </summary>
        private object[] OnEndFirePreSyncStrategies(System.IAsyncResult result) {
            this.EndFirePreSyncStrategies(result);
            return null;
        }
        
        /// <summary>
        /// Raises `FirePreSyncStrategiesCompleted` with plain `AsyncCompletedEventArgs`, carrying
        /// only error, cancellation and user state.
        /// </summary>
        private void OnFirePreSyncStrategiesCompleted(object state) {
            if ((this.FirePreSyncStrategiesCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.FirePreSyncStrategiesCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the operation without user state.
        /// </summary>
        public void FirePreSyncStrategiesAsync() {
            this.FirePreSyncStrategiesAsync(null);
        }
        
        /// <summary>
        /// Same lazy delegate caching as `DoLoginAsync`, but with this operation's own three
        /// fields, so the two operations never share adapters.
        /// </summary>
        public void FirePreSyncStrategiesAsync(object userState) {
            if ((this.onBeginFirePreSyncStrategiesDelegate == null)) {
                this.onBeginFirePreSyncStrategiesDelegate = new BeginOperationDelegate(this.OnBeginFirePreSyncStrategies);
            }
            if ((this.onEndFirePreSyncStrategiesDelegate == null)) {
                this.onEndFirePreSyncStrategiesDelegate = new EndOperationDelegate(this.OnEndFirePreSyncStrategies);
            }
            if ((this.onFirePreSyncStrategiesCompletedDelegate == null)) {
                this.onFirePreSyncStrategiesCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnFirePreSyncStrategiesCompleted);
            }
            // Passes null inputs. The end adapter returns no results, and the completion callback
            // reads only error, cancellation and state.
            base.InvokeAsync(this.onBeginFirePreSyncStrategiesDelegate, null, this.onEndFirePreSyncStrategiesDelegate, this.onFirePreSyncStrategiesCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards the logout request to the channel and returns the raw response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLogoutResponse ContentServiceHttpGet.DoLogout(DoLogoutRequest request) {
            return base.Channel.DoLogout(request);
        }
        
        /// <summary>
        /// Synchronous logout. It mirrors `DoLogin`: an empty request goes out, and the `boolean`
        /// member of the response is the only thing returned.
        /// </summary>
        public bool DoLogout() {
            DoLogoutRequest inValue = new DoLogoutRequest();
            DoLogoutResponse retVal = ((ContentServiceHttpGet)(this)).DoLogout(inValue);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Starts the channel logout call with the caller's callback and state.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginDoLogout(DoLogoutRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginDoLogout(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin form of the parameterless logout. The `IAsyncResult` it returns is what
        /// `EndDoLogout` expects.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginDoLogout(System.AsyncCallback callback, object asyncState) {
            DoLogoutRequest inValue = new DoLogoutRequest();
            return ((ContentServiceHttpGet)(this)).BeginDoLogout(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel logout. Errors from the call surface here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        DoLogoutResponse ContentServiceHttpGet.EndDoLogout(System.IAsyncResult result) {
            return base.Channel.EndDoLogout(result);
        }
        
        /// <summary>
        /// The interface cast keeps this call from resolving to this same method, which has the
        /// same signature, just as in `EndDoLogin`.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndDoLogout(System.IAsyncResult result) {
            DoLogoutResponse retVal = ((ContentServiceHttpGet)(this)).EndDoLogout(result);
            return retVal.boolean;
        }
        
        /// <summary>
        /// Begin adapter. It ignores `inValues`, which `DoLogoutAsync` always passes as null.
        /// </summary>
        private System.IAsyncResult OnBeginDoLogout(object[] inValues, System.AsyncCallback callback, object asyncState) {
            return this.BeginDoLogout(callback, asyncState);
        }
        
        /// <summary>
        /// Puts the logout boolean at index 0 of the results array read by the completion
        /// arguments.
        /// </summary>
        private object[] OnEndDoLogout(System.IAsyncResult result) {
            bool retVal = this.EndDoLogout(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Builds `DoLogoutCompletedEventArgs1` from the `InvokeAsync` results. Nothing is raised
        /// if no handler is attached.
        /// </summary>
        private void OnDoLogoutCompleted(object state) {
            if ((this.DoLogoutCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.DoLogoutCompleted(this, new DoLogoutCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Starts the event-based logout without user state.
        /// </summary>
        public void DoLogoutAsync() {
            this.DoLogoutAsync(null);
        }
        
        /// <summary>
        /// Creates and caches the logout adapters on first use, then starts the call.
        /// `DoLogoutCompleted` reports the outcome.
        /// </summary>
        public void DoLogoutAsync(object userState) {
            if ((this.onBeginDoLogoutDelegate == null)) {
                this.onBeginDoLogoutDelegate = new BeginOperationDelegate(this.OnBeginDoLogout);
            }
            if ((this.onEndDoLogoutDelegate == null)) {
                this.onEndDoLogoutDelegate = new EndOperationDelegate(this.OnEndDoLogout);
            }
            if ((this.onDoLogoutCompletedDelegate == null)) {
                this.onDoLogoutCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnDoLogoutCompleted);
            }
            // Null inputs, because logout takes no arguments.
            base.InvokeAsync(this.onBeginDoLogoutDelegate, null, this.onEndDoLogoutDelegate, this.onDoLogoutCompletedDelegate, userState);
        }
        
        /// <summary>
        /// Forwards a content request to the channel and returns the full response message.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse ContentServiceHttpGet.GetContent(GetContentRequest request) {
            return base.Channel.GetContent(request);
        }
        
        /// <summary>
        /// Copies `id` and `language` into the request as given, without checking them, then
        /// returns only the response's `ContentReturn`.
        /// </summary>
        public ContentReturn GetContent(string id, string language) {
            GetContentRequest inValue = new GetContentRequest();
            inValue.id = id;
            inValue.language = language;
            // The interface cast reaches the explicit message-based member, because the overload
            // taking two strings is a different method.
            GetContentResponse retVal = ((ContentServiceHttpGet)(this)).GetContent(inValue);
            return retVal.ContentReturn;
        }
        
        /// <summary>
        /// Starts the message-based content call on the channel.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult ContentServiceHttpGet.BeginGetContent(GetContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginGetContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Builds the same request as the synchronous `GetContent` and starts the call. Pass the
        /// returned `IAsyncResult` to `EndGetContent`.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginGetContent(string id, string language, System.AsyncCallback callback, object asyncState) {
            GetContentRequest inValue = new GetContentRequest();
            inValue.id = id;
            inValue.language = language;
            return ((ContentServiceHttpGet)(this)).BeginGetContent(inValue, callback, asyncState);
        }
        
        /// <summary>
        /// Completes the channel content call. Service errors surface here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        GetContentResponse ContentServiceHttpGet.EndGetContent(System.IAsyncResult result) {
            return base.Channel.EndGetContent(result);
        }
        
        /// <summary>
        /// Unwraps `ContentReturn` from the response message. The interface cast keeps this call
        /// from resolving to this same method, which has the same signature.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public ContentReturn EndGetContent(System.IAsyncResult result) {
            GetContentResponse retVal = ((ContentServiceHttpGet)(this)).EndGetContent(result);
            return retVal.ContentReturn;
        }
        
        /// <summary>
        /// Begin adapter. It expects `inValues` to hold `id` at index 0 and `language` at index 1,
        /// both strings. Any other order or type fails the cast or swaps the arguments.
        /// </summary>
        private System.IAsyncResult OnBeginGetContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            string id = ((string)(inValues[0]));
            string language = ((string)(inValues[1]));
            return this.BeginGetContent(id, language, callback, asyncState);
        }
        
        /// <summary>
        /// Puts the `ContentReturn` at index 0 of the results array that
        /// `GetContentCompletedEventArgs1` receives.
        /// </summary>
        private object[] OnEndGetContent(System.IAsyncResult result) {
            ContentReturn retVal = this.EndGetContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raises `GetContentCompleted` with the packed results, any error, the cancellation flag
        /// and the caller's user state.
        /// </summary>
        private void OnGetContentCompleted(object state) {
            if ((this.GetContentCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.GetContentCompleted(this, new GetContentCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that starts the event-based content fetch with a null user state.
        /// </summary>
        public void GetContentAsync(string id, string language) {
            this.GetContentAsync(id, language, null);
        }
    }
    #pragma warning restore 1591
}
