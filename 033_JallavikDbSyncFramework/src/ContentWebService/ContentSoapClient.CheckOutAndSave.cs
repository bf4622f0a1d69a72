namespace Jallavik.DbSync.Framework.ContentWebService {
    using System;
    using System.ComponentModel;
    using System.Xml.Serialization;
    using System.Collections.Generic;
    using System.ServiceModel;
    
    
    public partial class ContentSoapClient : System.ServiceModel.ClientBase<ContentSoap>, ContentSoap {
        
#if REPEATS_CONTENTSOAPCLIENT_EVENTS // the field-like events of ContentSoapClient.cs, which the raising code names, are built
        /// <summary>
        /// Lock-free subscribe: the combined delegate is written to the field only if nobody
        /// changed it since it was read. On a lost race, CompareExchange returns the newer value
        /// and the loop retries from it, so a concurrent add or remove is never overwritten.
        /// </summary>
        public event System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> GetAllUnassignedItemApprovalsCompleted {
            add {
                System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> inValue = this.GetAllUnassignedItemApprovalsCompletedEvent;
                System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    // Delegate.Combine with a null comparand returns value itself, so the first
                    // subscriber needs no special case. Each pass builds a new immutable
                    // invocation list; comparand itself is never mutated.
                    System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> replacement = ((System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    // CompareExchange returns what was in the field before the call. If that
                    // equals comparand, the swap happened and the loop ends. Otherwise inValue now
                    // holds the current value and the next pass combines onto it.
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetAllUnassignedItemApprovalsCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            // Unsubscribe uses the same retry loop as add. Delegate.Remove returns its input
            // unchanged when value is not subscribed, so removing an unknown or null handler is
            // harmless. Removing the last handler leaves the field null.
            remove {
                System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> inValue = this.GetAllUnassignedItemApprovalsCompletedEvent;
                System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    // Delegate.Remove takes out the last occurrence of value. A handler added
                    // twice stays subscribed once after one removal.
                    System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs> replacement = ((System.EventHandler<GetAllUnassignedItemApprovalsCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetAllUnassignedItemApprovalsCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetChildContentCompletedEventArgs> GetChildContentCompleted {
            add {
                System.EventHandler<GetChildContentCompletedEventArgs> inValue = this.GetChildContentCompletedEvent;
                System.EventHandler<GetChildContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetChildContentCompletedEventArgs> replacement = ((System.EventHandler<GetChildContentCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetChildContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetChildContentCompletedEventArgs> inValue = this.GetChildContentCompletedEvent;
                System.EventHandler<GetChildContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetChildContentCompletedEventArgs> replacement = ((System.EventHandler<GetChildContentCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetChildContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetChildContent1CompletedEventArgs> GetChildContent1Completed {
            add {
                System.EventHandler<GetChildContent1CompletedEventArgs> inValue = this.GetChildContent1CompletedEvent;
                System.EventHandler<GetChildContent1CompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetChildContent1CompletedEventArgs> replacement = ((System.EventHandler<GetChildContent1CompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetChildContent1CompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetChildContent1CompletedEventArgs> inValue = this.GetChildContent1CompletedEvent;
                System.EventHandler<GetChildContent1CompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetChildContent1CompletedEventArgs> replacement = ((System.EventHandler<GetChildContent1CompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetChildContent1CompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetContentCompletedEventArgs> GetContentCompleted {
            add {
                System.EventHandler<GetContentCompletedEventArgs> inValue = this.GetContentCompletedEvent;
                System.EventHandler<GetContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentCompletedEventArgs> replacement = ((System.EventHandler<GetContentCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetContentCompletedEventArgs> inValue = this.GetContentCompletedEvent;
                System.EventHandler<GetContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentCompletedEventArgs> replacement = ((System.EventHandler<GetContentCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetContentByHistoryCompletedEventArgs> GetContentByHistoryCompleted {
            add {
                System.EventHandler<GetContentByHistoryCompletedEventArgs> inValue = this.GetContentByHistoryCompletedEvent;
                System.EventHandler<GetContentByHistoryCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentByHistoryCompletedEventArgs> replacement = ((System.EventHandler<GetContentByHistoryCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentByHistoryCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetContentByHistoryCompletedEventArgs> inValue = this.GetContentByHistoryCompletedEvent;
                System.EventHandler<GetContentByHistoryCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentByHistoryCompletedEventArgs> replacement = ((System.EventHandler<GetContentByHistoryCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentByHistoryCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetContentStateCompletedEventArgs> GetContentStateCompleted {
            add {
                System.EventHandler<GetContentStateCompletedEventArgs> inValue = this.GetContentStateCompletedEvent;
                System.EventHandler<GetContentStateCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentStateCompletedEventArgs> replacement = ((System.EventHandler<GetContentStateCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentStateCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetContentStateCompletedEventArgs> inValue = this.GetContentStateCompletedEvent;
                System.EventHandler<GetContentStateCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentStateCompletedEventArgs> replacement = ((System.EventHandler<GetContentStateCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentStateCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetContentStatusCompletedEventArgs> GetContentStatusCompleted {
            add {
                System.EventHandler<GetContentStatusCompletedEventArgs> inValue = this.GetContentStatusCompletedEvent;
                System.EventHandler<GetContentStatusCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentStatusCompletedEventArgs> replacement = ((System.EventHandler<GetContentStatusCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentStatusCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetContentStatusCompletedEventArgs> inValue = this.GetContentStatusCompletedEvent;
                System.EventHandler<GetContentStatusCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetContentStatusCompletedEventArgs> replacement = ((System.EventHandler<GetContentStatusCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetContentStatusCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<GetDomainCompletedEventArgs> GetDomainCompleted {
            add {
                System.EventHandler<GetDomainCompletedEventArgs> inValue = this.GetDomainCompletedEvent;
                System.EventHandler<GetDomainCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetDomainCompletedEventArgs> replacement = ((System.EventHandler<GetDomainCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetDomainCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<GetDomainCompletedEventArgs> inValue = this.GetDomainCompletedEvent;
                System.EventHandler<GetDomainCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<GetDomainCompletedEventArgs> replacement = ((System.EventHandler<GetDomainCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.GetDomainCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<MoveContentToFolderCompletedEventArgs> MoveContentToFolderCompleted {
            add {
                System.EventHandler<MoveContentToFolderCompletedEventArgs> inValue = this.MoveContentToFolderCompletedEvent;
                System.EventHandler<MoveContentToFolderCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<MoveContentToFolderCompletedEventArgs> replacement = ((System.EventHandler<MoveContentToFolderCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.MoveContentToFolderCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<MoveContentToFolderCompletedEventArgs> inValue = this.MoveContentToFolderCompletedEvent;
                System.EventHandler<MoveContentToFolderCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<MoveContentToFolderCompletedEventArgs> replacement = ((System.EventHandler<MoveContentToFolderCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.MoveContentToFolderCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<PublishContentCompletedEventArgs> PublishContentCompleted {
            add {
                System.EventHandler<PublishContentCompletedEventArgs> inValue = this.PublishContentCompletedEvent;
                System.EventHandler<PublishContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<PublishContentCompletedEventArgs> replacement = ((System.EventHandler<PublishContentCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.PublishContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<PublishContentCompletedEventArgs> inValue = this.PublishContentCompletedEvent;
                System.EventHandler<PublishContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<PublishContentCompletedEventArgs> replacement = ((System.EventHandler<PublishContentCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.PublishContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<RenameContentCompletedEventArgs> RenameContentCompleted {
            add {
                System.EventHandler<RenameContentCompletedEventArgs> inValue = this.RenameContentCompletedEvent;
                System.EventHandler<RenameContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<RenameContentCompletedEventArgs> replacement = ((System.EventHandler<RenameContentCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.RenameContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<RenameContentCompletedEventArgs> inValue = this.RenameContentCompletedEvent;
                System.EventHandler<RenameContentCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<RenameContentCompletedEventArgs> replacement = ((System.EventHandler<RenameContentCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.RenameContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<SubmitForDeleteCompletedEventArgs> SubmitForDeleteCompleted {
            add {
                System.EventHandler<SubmitForDeleteCompletedEventArgs> inValue = this.SubmitForDeleteCompletedEvent;
                System.EventHandler<SubmitForDeleteCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<SubmitForDeleteCompletedEventArgs> replacement = ((System.EventHandler<SubmitForDeleteCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.SubmitForDeleteCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<SubmitForDeleteCompletedEventArgs> inValue = this.SubmitForDeleteCompletedEvent;
                System.EventHandler<SubmitForDeleteCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<SubmitForDeleteCompletedEventArgs> replacement = ((System.EventHandler<SubmitForDeleteCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.SubmitForDeleteCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<UndoCheckoutCompletedEventArgs> UndoCheckoutCompleted {
            add {
                System.EventHandler<UndoCheckoutCompletedEventArgs> inValue = this.UndoCheckoutCompletedEvent;
                System.EventHandler<UndoCheckoutCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<UndoCheckoutCompletedEventArgs> replacement = ((System.EventHandler<UndoCheckoutCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.UndoCheckoutCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<UndoCheckoutCompletedEventArgs> inValue = this.UndoCheckoutCompletedEvent;
                System.EventHandler<UndoCheckoutCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<UndoCheckoutCompletedEventArgs> replacement = ((System.EventHandler<UndoCheckoutCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.UndoCheckoutCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        /// <summary>
        /// This event and the next use plain AsyncCompletedEventArgs because their operations carry
        /// no result. They keep the same lock-free add/remove pattern as the typed events above.
        /// </summary>
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentCompleted {
            add {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> inValue = this.NotifySubscriptionForSynchronizedContentCompletedEvent;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> replacement = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.NotifySubscriptionForSynchronizedContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> inValue = this.NotifySubscriptionForSynchronizedContentCompletedEvent;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> replacement = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.NotifySubscriptionForSynchronizedContentCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
        
        public event System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> NotifySubscriptionForSynchronizedContentByTypeCompleted {
            add {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> inValue = this.NotifySubscriptionForSynchronizedContentByTypeCompletedEvent;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> replacement = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Combine(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.NotifySubscriptionForSynchronizedContentByTypeCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
            remove {
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> inValue = this.NotifySubscriptionForSynchronizedContentByTypeCompletedEvent;
                System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> comparand;
                do {
                    comparand = inValue;
                    System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs> replacement = ((System.EventHandler<System.ComponentModel.AsyncCompletedEventArgs>)(System.Delegate.Remove(comparand, value)));
                    inValue = System.Threading.Interlocked.CompareExchange(ref this.NotifySubscriptionForSynchronizedContentByTypeCompletedEvent, replacement, comparand);
                }
                    while ((inValue != comparand));
            }
        }
#endif
        
        /// <summary>
        /// Explicit interface member taking the wrapped message contract. It forwards straight to
        /// the channel; the public overload below builds the request and unwraps the response.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.CheckOutContent(Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest request) {
            return base.Channel.CheckOutContent(request);
        }
        
        /// <summary>
        /// Blocking call. It packs the header, request info and content ID into the message
        /// contract and returns only the boolean result field. Channel faults and communication
        /// errors propagate to the caller as exceptions.
        /// </summary>
        public bool CheckOutContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            // Casting to the interface picks the explicit implementation above. Calling
            // CheckOutContent on this without the cast would bind to this overload again.
            Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).CheckOutContent(inValue);
            return retVal.CheckOutContentResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginCheckOutContent(Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCheckOutContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Begin half of the APM pair; it must be matched by EndCheckOutContent on the returned
        /// IAsyncResult to collect the result or exception.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCheckOutContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.CheckOutContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginCheckOutContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndCheckOutContent(System.IAsyncResult result) {
            return base.Channel.EndCheckOutContent(result);
        }
        
        /// <summary>
        /// Rethrows any fault from the call and unwraps the boolean from the response contract.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndCheckOutContent(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.CheckOutContentResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndCheckOutContent(result);
            return retVal.CheckOutContentResult;
        }
        
        /// <summary>
        /// Called by ClientBase.InvokeAsync on the caller's behalf. The indexes must match the
        /// array order built in CheckOutContentAsync: header, request info, content ID. Reordering
        /// either side breaks the casts at run time, not at compile time.
        /// </summary>
        private System.IAsyncResult OnBeginCheckOutContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            // Unboxing cast: inValues[2] must be a boxed long, as CheckOutContentAsync stores it.
            // A boxed int here would throw InvalidCastException.
            long ContentID = ((long)(inValues[2]));
            return this.BeginCheckOutContent(AuthenticationHeader, RequestInfoParameters, ContentID, callback, asyncState);
        }
        
        /// <summary>
        /// The returned array becomes the Results of the completion args, so index 0 holds the
        /// boolean result. The completed event args read it back from that position.
        /// </summary>
        private object[] OnEndCheckOutContent(System.IAsyncResult result) {
            bool retVal = this.EndCheckOutContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Runs through the SendOrPostCallback InvokeAsync was given, so handlers are raised on the
        /// captured synchronization context when one exists. Without subscribers the result is
        /// dropped silently, including any error.
        /// </summary>
        private void OnCheckOutContentCompleted(object state) {
            // Guards against raising with no subscribers; invoking a null delegate would throw
            // NullReferenceException.
            if ((this.CheckOutContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Error and Cancelled are copied through unchanged. Handlers must check Error
                // before reading the result, since a failed call has no usable Results.
                this.CheckOutContentCompleted(this, new CheckOutContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Convenience overload that passes a null userState.
        /// </summary>
        public void CheckOutContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID) {
            this.CheckOutContentAsync(AuthenticationHeader, RequestInfoParameters, ContentID, null);
        }
        
        /// <summary>
        /// Event-based pattern: returns at once and reports through the completed event, not
        /// through a return value. userState is passed through to the event args so a caller can
        /// tell overlapping calls apart.
        /// </summary>
        public void CheckOutContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, long ContentID, object userState) {
            // The three delegates are created once and reused for later calls instead of
            // allocating new ones on every call. Two threads racing here may each create one;
            // either instance works the same.
            if ((this.onBeginCheckOutContentDelegate == null)) {
                this.onBeginCheckOutContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginCheckOutContent);
            }
            if ((this.onEndCheckOutContentDelegate == null)) {
                this.onEndCheckOutContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndCheckOutContent);
            }
            if ((this.onCheckOutContentCompletedDelegate == null)) {
                this.onCheckOutContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnCheckOutContentCompleted);
            }
            // Argument order in this array is the contract with OnBeginCheckOutContent, which
            // reads the values back by index.
            base.InvokeAsync(this.onBeginCheckOutContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        ContentID}, this.onEndCheckOutContentDelegate, this.onCheckOutContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.SaveContentResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.SaveContent(Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest request) {
            return base.Channel.SaveContent(request);
        }
        
        /// <summary>
        /// Blocking save that wraps contentEditData in the request contract. Only the boolean
        /// result reaches the caller; other response fields are discarded.
        /// </summary>
        public bool SaveContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, Jallavik.DbSync.Framework.ContentWebService.ContentEditData contentEditData) {
            Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.contentEditData = contentEditData;
            // The interface cast reaches the explicit channel-forwarding member, not this
            // overload.
            Jallavik.DbSync.Framework.ContentWebService.SaveContentResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).SaveContent(inValue);
            return retVal.SaveContentResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginSaveContent(Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginSaveContent(request, callback, asyncState);
        }
        
        /// <summary>
        /// Must be matched by EndSaveContent on the returned IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginSaveContent(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, Jallavik.DbSync.Framework.ContentWebService.ContentEditData contentEditData, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.SaveContentRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.contentEditData = contentEditData;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginSaveContent(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.SaveContentResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndSaveContent(System.IAsyncResult result) {
            return base.Channel.EndSaveContent(result);
        }
        
        /// <summary>
        /// Any service fault surfaces here, not at Begin time.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public bool EndSaveContent(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.SaveContentResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndSaveContent(result);
            return retVal.SaveContentResult;
        }
        
        /// <summary>
        /// Indexes follow the array built in SaveContentAsync: header, request info, edit data.
        /// </summary>
        private System.IAsyncResult OnBeginSaveContent(object[] inValues, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader = ((Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader)(inValues[0]));
            Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters = ((Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters)(inValues[1]));
            Jallavik.DbSync.Framework.ContentWebService.ContentEditData contentEditData = ((Jallavik.DbSync.Framework.ContentWebService.ContentEditData)(inValues[2]));
            return this.BeginSaveContent(AuthenticationHeader, RequestInfoParameters, contentEditData, callback, asyncState);
        }
        
        /// <summary>
        /// The single-element array becomes the Results read by SaveContentCompletedEventArgs.
        /// </summary>
        private object[] OnEndSaveContent(System.IAsyncResult result) {
            bool retVal = this.EndSaveContent(result);
            return new object[] {
                    retVal};
        }
        
        /// <summary>
        /// Raised on the context captured by InvokeAsync. With no subscribers, the result and any
        /// error are dropped.
        /// </summary>
        private void OnSaveContentCompleted(object state) {
            if ((this.SaveContentCompleted != null)) {
                System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs e = ((System.ServiceModel.ClientBase<ContentSoap>.InvokeAsyncCompletedEventArgs)(state));
                // Error and Cancelled are passed through as given, so handlers must check Error
                // before reading the result.
                this.SaveContentCompleted(this, new SaveContentCompletedEventArgs(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }
        
        /// <summary>
        /// Overload with a null userState.
        /// </summary>
        public void SaveContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, Jallavik.DbSync.Framework.ContentWebService.ContentEditData contentEditData) {
            this.SaveContentAsync(AuthenticationHeader, RequestInfoParameters, contentEditData, null);
        }
        
        /// <summary>
        /// The delegates are cached after first use; a race only creates an extra, equivalent
        /// delegate.
        /// </summary>
        public void SaveContentAsync(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, Jallavik.DbSync.Framework.ContentWebService.ContentEditData contentEditData, object userState) {
            if ((this.onBeginSaveContentDelegate == null)) {
                this.onBeginSaveContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.BeginOperationDelegate(this.OnBeginSaveContent);
            }
            if ((this.onEndSaveContentDelegate == null)) {
                this.onEndSaveContentDelegate = new System.ServiceModel.ClientBase<ContentSoap>.EndOperationDelegate(this.OnEndSaveContent);
            }
            if ((this.onSaveContentCompletedDelegate == null)) {
                this.onSaveContentCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSaveContentCompleted);
            }
            // Element order must stay in step with OnBeginSaveContent.
            base.InvokeAsync(this.onBeginSaveContentDelegate, new object[] {
                        AuthenticationHeader,
                        RequestInfoParameters,
                        contentEditData}, this.onEndSaveContentDelegate, this.onSaveContentCompletedDelegate, userState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.CopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest request) {
            return base.Channel.CopyContentToFolder(request);
        }
        
        /// <summary>
        /// Unlike CheckOutContent, ContentID here is a string while FolderID is a long, as the
        /// request contract defines them. Returns the ContentData from the response contract;
        /// Publish and Language are passed through unchanged.
        /// </summary>
        public Jallavik.DbSync.Framework.ContentWebService.ContentData CopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentID, long FolderID, string Language, bool Publish) {
            Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.Language = Language;
            inValue.Publish = Publish;
            // The interface cast selects the explicit member that calls the channel.
            Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).CopyContentToFolder(inValue);
            return retVal.CopyContentToFolderResult;
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        System.IAsyncResult Jallavik.DbSync.Framework.ContentWebService.ContentSoap.BeginCopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest request, System.AsyncCallback callback, object asyncState) {
            return base.Channel.BeginCopyContentToFolder(request, callback, asyncState);
        }
        
        /// <summary>
        /// Must be completed with EndCopyContentToFolder on the returned IAsyncResult.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public System.IAsyncResult BeginCopyContentToFolder(Jallavik.DbSync.Framework.ContentWebService.AuthenticationHeader AuthenticationHeader, Jallavik.DbSync.Framework.ContentWebService.RequestInfoParameters RequestInfoParameters, string ContentID, long FolderID, string Language, bool Publish, System.AsyncCallback callback, object asyncState) {
            Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest inValue = new Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderRequest();
            inValue.AuthenticationHeader = AuthenticationHeader;
            inValue.RequestInfoParameters = RequestInfoParameters;
            inValue.ContentID = ContentID;
            inValue.FolderID = FolderID;
            inValue.Language = Language;
            inValue.Publish = Publish;
            return ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).BeginCopyContentToFolder(inValue, callback, asyncState);
        }
        
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse Jallavik.DbSync.Framework.ContentWebService.ContentSoap.EndCopyContentToFolder(System.IAsyncResult result) {
            return base.Channel.EndCopyContentToFolder(result);
        }
        
        /// <summary>
        /// Unwraps the ContentData result; faults are rethrown here.
        /// </summary>
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        public Jallavik.DbSync.Framework.ContentWebService.ContentData EndCopyContentToFolder(System.IAsyncResult result) {
            Jallavik.DbSync.Framework.ContentWebService.CopyContentToFolderResponse retVal = ((Jallavik.DbSync.Framework.ContentWebService.ContentSoap)(this)).EndCopyContentToFolder(result);
            return retVal.CopyContentToFolderResult;
        }
    }
}
