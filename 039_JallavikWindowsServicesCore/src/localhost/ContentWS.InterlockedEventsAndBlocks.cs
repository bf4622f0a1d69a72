namespace Jallavik.WindowsServices.Core.localhost {
    public partial class ContentWS : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
#if EXPLICIT_EVENT_ACCESSORS // the field-like events of ContentWS.Messages.cs stand in their place: the raising code (ContentWS.EcmSearchAndMenus.cs, Reference.cs) names the events
        /// <summary>
        /// Add and remove are written by hand so that subscribing from several threads never loses
        /// a handler. Every event below repeats this pattern, and only the delegate type and
        /// backing field change.
        /// </summary>
        public event ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted {
            add {
                ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted2 = this.ecmIndexSearchCompletedEvent;
                ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted3;
                // This is a compare-and-swap retry loop in place of a lock. Delegates are
                // immutable, so each pass builds a whole new list and never edits the one other
                // threads may be reading. Code that raises the event can therefore read the field
                // without taking a lock.
                do {
                    ecmIndexSearchCompleted3 = ecmIndexSearchCompleted2;
                    // Combine with a null snapshot returns the new handler alone, so the first
                    // subscription needs no special case. A null value leaves the list unchanged.
                    ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted4 = ((ecmIndexSearchCompletedEventHandler)(System.Delegate.Combine(ecmIndexSearchCompleted3, value)));
                    // CompareExchange writes the new list only if the field still holds the
                    // snapshot taken at the start of this pass, and it always returns the value
                    // the field held before the call. If another thread added or removed a handler
                    // in between, the returned value differs from the snapshot, nothing is
                    // written, and the loop runs again on the fresher value. For example, the list
                    // holds A, and two threads add B and C at once. One exchange stores A+B. The
                    // other gets A+B back instead of A, retries, and stores A+B+C, so no
                    // subscription is lost.
                    ecmIndexSearchCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmIndexSearchCompletedEvent, ecmIndexSearchCompleted4, ecmIndexSearchCompleted3);
                }
                while ((object)ecmIndexSearchCompleted2 != (object)ecmIndexSearchCompleted3);
            }
            // Remove uses the same retry loop as add, so an unsubscribe racing a subscribe cannot
            // undo it.
            remove {
                ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted2 = this.ecmIndexSearchCompletedEvent;
                ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted3;
                do {
                    ecmIndexSearchCompleted3 = ecmIndexSearchCompleted2;
                    // Remove drops only the last occurrence of a handler added more than once.
                    // Removing a handler that is not in the list leaves the list unchanged, and
                    // the exchange then stores the same instance. Removing the only handler yields
                    // null, which subscribers of the completed events rely on to mean "no
                    // listeners".
                    ecmIndexSearchCompletedEventHandler ecmIndexSearchCompleted4 = ((ecmIndexSearchCompletedEventHandler)(System.Delegate.Remove(ecmIndexSearchCompleted3, value)));
                    ecmIndexSearchCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmIndexSearchCompletedEvent, ecmIndexSearchCompleted4, ecmIndexSearchCompleted3);
                }
                while ((object)ecmIndexSearchCompleted2 != (object)ecmIndexSearchCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmLoginCompletedEventHandler ecmLoginCompleted {
            add {
                ecmLoginCompletedEventHandler ecmLoginCompleted2 = this.ecmLoginCompletedEvent;
                ecmLoginCompletedEventHandler ecmLoginCompleted3;
                do {
                    ecmLoginCompleted3 = ecmLoginCompleted2;
                    ecmLoginCompletedEventHandler ecmLoginCompleted4 = ((ecmLoginCompletedEventHandler)(System.Delegate.Combine(ecmLoginCompleted3, value)));
                    ecmLoginCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmLoginCompletedEvent, ecmLoginCompleted4, ecmLoginCompleted3);
                }
                while ((object)ecmLoginCompleted2 != (object)ecmLoginCompleted3);
            }
            remove {
                ecmLoginCompletedEventHandler ecmLoginCompleted2 = this.ecmLoginCompletedEvent;
                ecmLoginCompletedEventHandler ecmLoginCompleted3;
                do {
                    ecmLoginCompleted3 = ecmLoginCompleted2;
                    ecmLoginCompletedEventHandler ecmLoginCompleted4 = ((ecmLoginCompletedEventHandler)(System.Delegate.Remove(ecmLoginCompleted3, value)));
                    ecmLoginCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmLoginCompletedEvent, ecmLoginCompleted4, ecmLoginCompleted3);
                }
                while ((object)ecmLoginCompleted2 != (object)ecmLoginCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted {
            add {
                ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted2 = this.ecmLanguageSelectCompletedEvent;
                ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted3;
                do {
                    ecmLanguageSelectCompleted3 = ecmLanguageSelectCompleted2;
                    ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted4 = ((ecmLanguageSelectCompletedEventHandler)(System.Delegate.Combine(ecmLanguageSelectCompleted3, value)));
                    ecmLanguageSelectCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmLanguageSelectCompletedEvent, ecmLanguageSelectCompleted4, ecmLanguageSelectCompleted3);
                }
                while ((object)ecmLanguageSelectCompleted2 != (object)ecmLanguageSelectCompleted3);
            }
            remove {
                ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted2 = this.ecmLanguageSelectCompletedEvent;
                ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted3;
                do {
                    ecmLanguageSelectCompleted3 = ecmLanguageSelectCompleted2;
                    ecmLanguageSelectCompletedEventHandler ecmLanguageSelectCompleted4 = ((ecmLanguageSelectCompletedEventHandler)(System.Delegate.Remove(ecmLanguageSelectCompleted3, value)));
                    ecmLanguageSelectCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmLanguageSelectCompletedEvent, ecmLanguageSelectCompleted4, ecmLanguageSelectCompleted3);
                }
                while ((object)ecmLanguageSelectCompleted2 != (object)ecmLanguageSelectCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted {
            add {
                ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted2 = this.ecmGetMenuXMLCompletedEvent;
                ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted3;
                do {
                    ecmGetMenuXMLCompleted3 = ecmGetMenuXMLCompleted2;
                    ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted4 = ((ecmGetMenuXMLCompletedEventHandler)(System.Delegate.Combine(ecmGetMenuXMLCompleted3, value)));
                    ecmGetMenuXMLCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmGetMenuXMLCompletedEvent, ecmGetMenuXMLCompleted4, ecmGetMenuXMLCompleted3);
                }
                while ((object)ecmGetMenuXMLCompleted2 != (object)ecmGetMenuXMLCompleted3);
            }
            remove {
                ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted2 = this.ecmGetMenuXMLCompletedEvent;
                ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted3;
                do {
                    ecmGetMenuXMLCompleted3 = ecmGetMenuXMLCompleted2;
                    ecmGetMenuXMLCompletedEventHandler ecmGetMenuXMLCompleted4 = ((ecmGetMenuXMLCompletedEventHandler)(System.Delegate.Remove(ecmGetMenuXMLCompleted3, value)));
                    ecmGetMenuXMLCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmGetMenuXMLCompletedEvent, ecmGetMenuXMLCompleted4, ecmGetMenuXMLCompleted3);
                }
                while ((object)ecmGetMenuXMLCompleted2 != (object)ecmGetMenuXMLCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted {
            add {
                ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted2 = this.ecmDHTML_GenerateNextGenMenuCompletedEvent;
                ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted3;
                do {
                    ecmDHTML_GenerateNextGenMenuCompleted3 = ecmDHTML_GenerateNextGenMenuCompleted2;
                    ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted4 = ((ecmDHTML_GenerateNextGenMenuCompletedEventHandler)(System.Delegate.Combine(ecmDHTML_GenerateNextGenMenuCompleted3, value)));
                    ecmDHTML_GenerateNextGenMenuCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmDHTML_GenerateNextGenMenuCompletedEvent, ecmDHTML_GenerateNextGenMenuCompleted4, ecmDHTML_GenerateNextGenMenuCompleted3);
                }
                while ((object)ecmDHTML_GenerateNextGenMenuCompleted2 != (object)ecmDHTML_GenerateNextGenMenuCompleted3);
            }
            remove {
                ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted2 = this.ecmDHTML_GenerateNextGenMenuCompletedEvent;
                ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted3;
                do {
                    ecmDHTML_GenerateNextGenMenuCompleted3 = ecmDHTML_GenerateNextGenMenuCompleted2;
                    ecmDHTML_GenerateNextGenMenuCompletedEventHandler ecmDHTML_GenerateNextGenMenuCompleted4 = ((ecmDHTML_GenerateNextGenMenuCompletedEventHandler)(System.Delegate.Remove(ecmDHTML_GenerateNextGenMenuCompleted3, value)));
                    ecmDHTML_GenerateNextGenMenuCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmDHTML_GenerateNextGenMenuCompletedEvent, ecmDHTML_GenerateNextGenMenuCompleted4, ecmDHTML_GenerateNextGenMenuCompleted3);
                }
                while ((object)ecmDHTML_GenerateNextGenMenuCompleted2 != (object)ecmDHTML_GenerateNextGenMenuCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted {
            add {
                ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted2 = this.ecmDHTML_DropNextGenMenuCompletedEvent;
                ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted3;
                do {
                    ecmDHTML_DropNextGenMenuCompleted3 = ecmDHTML_DropNextGenMenuCompleted2;
                    ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted4 = ((ecmDHTML_DropNextGenMenuCompletedEventHandler)(System.Delegate.Combine(ecmDHTML_DropNextGenMenuCompleted3, value)));
                    ecmDHTML_DropNextGenMenuCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmDHTML_DropNextGenMenuCompletedEvent, ecmDHTML_DropNextGenMenuCompleted4, ecmDHTML_DropNextGenMenuCompleted3);
                }
                while ((object)ecmDHTML_DropNextGenMenuCompleted2 != (object)ecmDHTML_DropNextGenMenuCompleted3);
            }
            remove {
                ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted2 = this.ecmDHTML_DropNextGenMenuCompletedEvent;
                ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted3;
                do {
                    ecmDHTML_DropNextGenMenuCompleted3 = ecmDHTML_DropNextGenMenuCompleted2;
                    ecmDHTML_DropNextGenMenuCompletedEventHandler ecmDHTML_DropNextGenMenuCompleted4 = ((ecmDHTML_DropNextGenMenuCompletedEventHandler)(System.Delegate.Remove(ecmDHTML_DropNextGenMenuCompleted3, value)));
                    ecmDHTML_DropNextGenMenuCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmDHTML_DropNextGenMenuCompletedEvent, ecmDHTML_DropNextGenMenuCompleted4, ecmDHTML_DropNextGenMenuCompleted3);
                }
                while ((object)ecmDHTML_DropNextGenMenuCompleted2 != (object)ecmDHTML_DropNextGenMenuCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted {
            add {
                ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted2 = this.ecmBusinessRulesByIDCompletedEvent;
                ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted3;
                do {
                    ecmBusinessRulesByIDCompleted3 = ecmBusinessRulesByIDCompleted2;
                    ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted4 = ((ecmBusinessRulesByIDCompletedEventHandler)(System.Delegate.Combine(ecmBusinessRulesByIDCompleted3, value)));
                    ecmBusinessRulesByIDCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmBusinessRulesByIDCompletedEvent, ecmBusinessRulesByIDCompleted4, ecmBusinessRulesByIDCompleted3);
                }
                while ((object)ecmBusinessRulesByIDCompleted2 != (object)ecmBusinessRulesByIDCompleted3);
            }
            remove {
                ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted2 = this.ecmBusinessRulesByIDCompletedEvent;
                ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted3;
                do {
                    ecmBusinessRulesByIDCompleted3 = ecmBusinessRulesByIDCompleted2;
                    ecmBusinessRulesByIDCompletedEventHandler ecmBusinessRulesByIDCompleted4 = ((ecmBusinessRulesByIDCompletedEventHandler)(System.Delegate.Remove(ecmBusinessRulesByIDCompleted3, value)));
                    ecmBusinessRulesByIDCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmBusinessRulesByIDCompletedEvent, ecmBusinessRulesByIDCompleted4, ecmBusinessRulesByIDCompleted3);
                }
                while ((object)ecmBusinessRulesByIDCompleted2 != (object)ecmBusinessRulesByIDCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted {
            add {
                ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted2 = this.ecmBusinessRulesByIdentifierCompletedEvent;
                ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted3;
                do {
                    ecmBusinessRulesByIdentifierCompleted3 = ecmBusinessRulesByIdentifierCompleted2;
                    ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted4 = ((ecmBusinessRulesByIdentifierCompletedEventHandler)(System.Delegate.Combine(ecmBusinessRulesByIdentifierCompleted3, value)));
                    ecmBusinessRulesByIdentifierCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmBusinessRulesByIdentifierCompletedEvent, ecmBusinessRulesByIdentifierCompleted4, ecmBusinessRulesByIdentifierCompleted3);
                }
                while ((object)ecmBusinessRulesByIdentifierCompleted2 != (object)ecmBusinessRulesByIdentifierCompleted3);
            }
            remove {
                ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted2 = this.ecmBusinessRulesByIdentifierCompletedEvent;
                ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted3;
                do {
                    ecmBusinessRulesByIdentifierCompleted3 = ecmBusinessRulesByIdentifierCompleted2;
                    ecmBusinessRulesByIdentifierCompletedEventHandler ecmBusinessRulesByIdentifierCompleted4 = ((ecmBusinessRulesByIdentifierCompletedEventHandler)(System.Delegate.Remove(ecmBusinessRulesByIdentifierCompleted3, value)));
                    ecmBusinessRulesByIdentifierCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmBusinessRulesByIdentifierCompletedEvent, ecmBusinessRulesByIdentifierCompleted4, ecmBusinessRulesByIdentifierCompleted3);
                }
                while ((object)ecmBusinessRulesByIdentifierCompleted2 != (object)ecmBusinessRulesByIdentifierCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted {
            add {
                ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted2 = this.ecmTrackVisitCompletedEvent;
                ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted3;
                do {
                    ecmTrackVisitCompleted3 = ecmTrackVisitCompleted2;
                    ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted4 = ((ecmTrackVisitCompletedEventHandler)(System.Delegate.Combine(ecmTrackVisitCompleted3, value)));
                    ecmTrackVisitCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmTrackVisitCompletedEvent, ecmTrackVisitCompleted4, ecmTrackVisitCompleted3);
                }
                while ((object)ecmTrackVisitCompleted2 != (object)ecmTrackVisitCompleted3);
            }
            remove {
                ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted2 = this.ecmTrackVisitCompletedEvent;
                ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted3;
                do {
                    ecmTrackVisitCompleted3 = ecmTrackVisitCompleted2;
                    ecmTrackVisitCompletedEventHandler ecmTrackVisitCompleted4 = ((ecmTrackVisitCompletedEventHandler)(System.Delegate.Remove(ecmTrackVisitCompleted3, value)));
                    ecmTrackVisitCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmTrackVisitCompletedEvent, ecmTrackVisitCompleted4, ecmTrackVisitCompleted3);
                }
                while ((object)ecmTrackVisitCompleted2 != (object)ecmTrackVisitCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted {
            add {
                ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted2 = this.ecmContentRatingDialogCompletedEvent;
                ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted3;
                do {
                    ecmContentRatingDialogCompleted3 = ecmContentRatingDialogCompleted2;
                    ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted4 = ((ecmContentRatingDialogCompletedEventHandler)(System.Delegate.Combine(ecmContentRatingDialogCompleted3, value)));
                    ecmContentRatingDialogCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmContentRatingDialogCompletedEvent, ecmContentRatingDialogCompleted4, ecmContentRatingDialogCompleted3);
                }
                while ((object)ecmContentRatingDialogCompleted2 != (object)ecmContentRatingDialogCompleted3);
            }
            remove {
                ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted2 = this.ecmContentRatingDialogCompletedEvent;
                ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted3;
                do {
                    ecmContentRatingDialogCompleted3 = ecmContentRatingDialogCompleted2;
                    ecmContentRatingDialogCompletedEventHandler ecmContentRatingDialogCompleted4 = ((ecmContentRatingDialogCompletedEventHandler)(System.Delegate.Remove(ecmContentRatingDialogCompleted3, value)));
                    ecmContentRatingDialogCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmContentRatingDialogCompletedEvent, ecmContentRatingDialogCompleted4, ecmContentRatingDialogCompleted3);
                }
                while ((object)ecmContentRatingDialogCompleted2 != (object)ecmContentRatingDialogCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted {
            add {
                ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted2 = this.ecmContentRatingResultCompletedEvent;
                ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted3;
                do {
                    ecmContentRatingResultCompleted3 = ecmContentRatingResultCompleted2;
                    ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted4 = ((ecmContentRatingResultCompletedEventHandler)(System.Delegate.Combine(ecmContentRatingResultCompleted3, value)));
                    ecmContentRatingResultCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmContentRatingResultCompletedEvent, ecmContentRatingResultCompleted4, ecmContentRatingResultCompleted3);
                }
                while ((object)ecmContentRatingResultCompleted2 != (object)ecmContentRatingResultCompleted3);
            }
            remove {
                ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted2 = this.ecmContentRatingResultCompletedEvent;
                ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted3;
                do {
                    ecmContentRatingResultCompleted3 = ecmContentRatingResultCompleted2;
                    ecmContentRatingResultCompletedEventHandler ecmContentRatingResultCompleted4 = ((ecmContentRatingResultCompletedEventHandler)(System.Delegate.Remove(ecmContentRatingResultCompleted3, value)));
                    ecmContentRatingResultCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmContentRatingResultCompletedEvent, ecmContentRatingResultCompleted4, ecmContentRatingResultCompleted3);
                }
                while ((object)ecmContentRatingResultCompleted2 != (object)ecmContentRatingResultCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted {
            add {
                ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted2 = this.ecmGetFolderBreadcrumbCompletedEvent;
                ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted3;
                do {
                    ecmGetFolderBreadcrumbCompleted3 = ecmGetFolderBreadcrumbCompleted2;
                    ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted4 = ((ecmGetFolderBreadcrumbCompletedEventHandler)(System.Delegate.Combine(ecmGetFolderBreadcrumbCompleted3, value)));
                    ecmGetFolderBreadcrumbCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmGetFolderBreadcrumbCompletedEvent, ecmGetFolderBreadcrumbCompleted4, ecmGetFolderBreadcrumbCompleted3);
                }
                while ((object)ecmGetFolderBreadcrumbCompleted2 != (object)ecmGetFolderBreadcrumbCompleted3);
            }
            remove {
                ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted2 = this.ecmGetFolderBreadcrumbCompletedEvent;
                ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted3;
                do {
                    ecmGetFolderBreadcrumbCompleted3 = ecmGetFolderBreadcrumbCompleted2;
                    ecmGetFolderBreadcrumbCompletedEventHandler ecmGetFolderBreadcrumbCompleted4 = ((ecmGetFolderBreadcrumbCompletedEventHandler)(System.Delegate.Remove(ecmGetFolderBreadcrumbCompleted3, value)));
                    ecmGetFolderBreadcrumbCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmGetFolderBreadcrumbCompletedEvent, ecmGetFolderBreadcrumbCompleted4, ecmGetFolderBreadcrumbCompleted3);
                }
                while ((object)ecmGetFolderBreadcrumbCompleted2 != (object)ecmGetFolderBreadcrumbCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmMetadataListCompletedEventHandler ecmMetadataListCompleted {
            add {
                ecmMetadataListCompletedEventHandler ecmMetadataListCompleted2 = this.ecmMetadataListCompletedEvent;
                ecmMetadataListCompletedEventHandler ecmMetadataListCompleted3;
                do {
                    ecmMetadataListCompleted3 = ecmMetadataListCompleted2;
                    ecmMetadataListCompletedEventHandler ecmMetadataListCompleted4 = ((ecmMetadataListCompletedEventHandler)(System.Delegate.Combine(ecmMetadataListCompleted3, value)));
                    ecmMetadataListCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmMetadataListCompletedEvent, ecmMetadataListCompleted4, ecmMetadataListCompleted3);
                }
                while ((object)ecmMetadataListCompleted2 != (object)ecmMetadataListCompleted3);
            }
            remove {
                ecmMetadataListCompletedEventHandler ecmMetadataListCompleted2 = this.ecmMetadataListCompletedEvent;
                ecmMetadataListCompletedEventHandler ecmMetadataListCompleted3;
                do {
                    ecmMetadataListCompleted3 = ecmMetadataListCompleted2;
                    ecmMetadataListCompletedEventHandler ecmMetadataListCompleted4 = ((ecmMetadataListCompletedEventHandler)(System.Delegate.Remove(ecmMetadataListCompleted3, value)));
                    ecmMetadataListCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmMetadataListCompletedEvent, ecmMetadataListCompleted4, ecmMetadataListCompleted3);
                }
                while ((object)ecmMetadataListCompleted2 != (object)ecmMetadataListCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted {
            add {
                ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted2 = this.ecmRssAggregatorCompletedEvent;
                ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted3;
                do {
                    ecmRssAggregatorCompleted3 = ecmRssAggregatorCompleted2;
                    ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted4 = ((ecmRssAggregatorCompletedEventHandler)(System.Delegate.Combine(ecmRssAggregatorCompleted3, value)));
                    ecmRssAggregatorCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmRssAggregatorCompletedEvent, ecmRssAggregatorCompleted4, ecmRssAggregatorCompleted3);
                }
                while ((object)ecmRssAggregatorCompleted2 != (object)ecmRssAggregatorCompleted3);
            }
            remove {
                ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted2 = this.ecmRssAggregatorCompletedEvent;
                ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted3;
                do {
                    ecmRssAggregatorCompleted3 = ecmRssAggregatorCompleted2;
                    ecmRssAggregatorCompletedEventHandler ecmRssAggregatorCompleted4 = ((ecmRssAggregatorCompletedEventHandler)(System.Delegate.Remove(ecmRssAggregatorCompleted3, value)));
                    ecmRssAggregatorCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.ecmRssAggregatorCompletedEvent, ecmRssAggregatorCompleted4, ecmRssAggregatorCompleted3);
                }
                while ((object)ecmRssAggregatorCompleted2 != (object)ecmRssAggregatorCompleted3);
            }
        }
        
        /// <summary>
        /// This uses the same lock-free add and remove as ecmIndexSearchCompleted.
        /// </summary>
        public event GetGUIDCompletedEventHandler GetGUIDCompleted {
            add {
                GetGUIDCompletedEventHandler GetGUIDCompleted2 = this.GetGUIDCompletedEvent;
                GetGUIDCompletedEventHandler GetGUIDCompleted3;
                do {
                    GetGUIDCompleted3 = GetGUIDCompleted2;
                    GetGUIDCompletedEventHandler GetGUIDCompleted4 = ((GetGUIDCompletedEventHandler)(System.Delegate.Combine(GetGUIDCompleted3, value)));
                    GetGUIDCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.GetGUIDCompletedEvent, GetGUIDCompleted4, GetGUIDCompleted3);
                }
                while ((object)GetGUIDCompleted2 != (object)GetGUIDCompleted3);
            }
            remove {
                GetGUIDCompletedEventHandler GetGUIDCompleted2 = this.GetGUIDCompletedEvent;
                GetGUIDCompletedEventHandler GetGUIDCompleted3;
                do {
                    GetGUIDCompleted3 = GetGUIDCompleted2;
                    GetGUIDCompletedEventHandler GetGUIDCompleted4 = ((GetGUIDCompletedEventHandler)(System.Delegate.Remove(GetGUIDCompleted3, value)));
                    GetGUIDCompleted2 = System.Threading.Interlocked.CompareExchange(ref this.GetGUIDCompletedEvent, GetGUIDCompleted4, GetGUIDCompleted3);
                }
                while ((object)GetGUIDCompleted2 != (object)GetGUIDCompleted3);
            }
        }
#endif
        
        /// <summary>
        /// The action URI and both namespaces must match what the service expects, or the server
        /// rejects the request. With Wrapped and Literal, each parameter name becomes an XML
        /// element name, so renaming a parameter changes what is sent over the wire.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/SendNotification", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public void SendNotification([System.Xml.Serialization.XmlElementAttribute(IsNullable=true)] PdfStatusInfo data) {
            // Invoke finds the SOAP method by this string, and it must equal the name of the C#
            // method carrying the attribute. Renaming one without the other fails at run time, not
            // at compile time. The array is matched to the parameters by position. A SOAP fault
            // comes back as a thrown SoapException, and the call blocks the calling thread until a
            // reply arrives or Timeout elapses.
            this.Invoke("SendNotification", new object[] {
                        data});
        }
        
        /// <summary>
        /// This overload passes a null userState, so at most one such call can be pending on this
        /// proxy at a time.
        /// </summary>
        public void SendNotificationAsync(PdfStatusInfo data) {
            this.SendNotificationAsync(data, null);
        }
        
        /// <summary>
        /// Starting a call while another call on this proxy with the same userState is still
        /// pending is rejected by the base class. Pass a distinct state object for every call that
        /// may overlap.
        /// </summary>
        public void SendNotificationAsync(PdfStatusInfo data, object userState) {
            // The callback is created once and reused for every later call. If two threads get
            // here at the same time, each may create its own callback, and either works because
            // both point at the same method.
            if ((this.SendNotificationOperationCompleted == null)) {
                this.SendNotificationOperationCompleted = new System.Threading.SendOrPostCallback(this.OnSendNotificationOperationCompleted);
            }
            // InvokeAsync returns at once. The completion is posted through the synchronization
            // context captured when the call began. If the caller has none, as in a background
            // service thread, the handler runs on a thread-pool thread.
            this.InvokeAsync("SendNotification", new object[] {
                        data}, this.SendNotificationOperationCompleted, userState);
        }
        
        /// <summary>
        /// This is called once per completed call, on the thread chosen by the captured context,
        /// and receives the InvokeCompletedEventArgs built by the base class.
        /// </summary>
        private void OnSendNotificationOperationCompleted(object arg) {
            // If nobody has subscribed, the outcome is dropped here, and that includes any Error
            // from the call. A failed notification then goes unnoticed. Subscribe before calling
            // the Async method if failures matter.
            if ((this.SendNotificationCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // SendNotification returns nothing, so the plain AsyncCompletedEventArgs carries
                // only Error, Cancelled and UserState, with no result.
                this.SendNotificationCompleted(this, new System.ComponentModel.AsyncCompletedEventArgs(invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/Collection", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string Collection(long CollectionId, string DisplayFormatter) {
            // CollectionId and DisplayFormatter are sent in this order, matching the method
            // signature.
            object[] results = this.Invoke("Collection", new object[] {
                        CollectionId,
                        DisplayFormatter});
            // results[0] holds the return value. If the response omits it or marks it nil, this
            // yields null.
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, so a second Collection call must wait until the
        /// first completes.
        /// </summary>
        public void CollectionAsync(long CollectionId, string DisplayFormatter) {
            this.CollectionAsync(CollectionId, DisplayFormatter, null);
        }
        
        public void CollectionAsync(long CollectionId, string DisplayFormatter, object userState) {
            // The callback is cached as in SendNotificationAsync, and a racing double creation is
            // harmless.
            if ((this.CollectionOperationCompleted == null)) {
                this.CollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnCollectionOperationCompleted);
            }
            this.InvokeAsync("Collection", new object[] {
                        CollectionId,
                        DisplayFormatter}, this.CollectionOperationCompleted, userState);
        }
        
        private void OnCollectionOperationCompleted(object arg) {
            if ((this.CollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The raw Results array is handed to the event args so the handler can read the
                // returned string. On error or cancellation that array carries no usable value.
                this.CollectionCompleted(this, new CollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// With IsNullable on the return value, the service may answer with a nil element.
        /// GetCollection then returns null rather than an empty result, and callers must check for
        /// that.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetCollection", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(IsNullable=true)]
        public CollectionItemsResult GetCollection(long CollectionId, int GetHTML) {
            // GetHTML is an int on the wire, so any value, not only 0 or 1, is passed through
            // unchanged.
            object[] results = this.Invoke("GetCollection", new object[] {
                        CollectionId,
                        GetHTML});
            // The cast fails with an exception if the response was deserialized into another type.
            // A nil element gives null.
            return ((CollectionItemsResult)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, with the same limit on overlapping calls.
        /// </summary>
        public void GetCollectionAsync(long CollectionId, int GetHTML) {
            this.GetCollectionAsync(CollectionId, GetHTML, null);
        }
        
        public void GetCollectionAsync(long CollectionId, int GetHTML, object userState) {
            if ((this.GetCollectionOperationCompleted == null)) {
                this.GetCollectionOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetCollectionOperationCompleted);
            }
            this.InvokeAsync("GetCollection", new object[] {
                        CollectionId,
                        GetHTML}, this.GetCollectionOperationCompleted, userState);
        }
        
        private void OnGetCollectionOperationCompleted(object arg) {
            if ((this.GetCollectionCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                // The event args wrap the results so the handler can read the
                // CollectionItemsResult, which may be null as with the blocking call.
                this.GetCollectionCompleted(this, new GetCollectionCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ContentBlock", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ContentBlock(long ContentId) {
            object[] results = this.Invoke("ContentBlock", new object[] {
                        ContentId});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, with the same limit on overlapping calls.
        /// </summary>
        public void ContentBlockAsync(long ContentId) {
            this.ContentBlockAsync(ContentId, null);
        }
        
        public void ContentBlockAsync(long ContentId, object userState) {
            // The callback is cached once per proxy, as above.
            if ((this.ContentBlockOperationCompleted == null)) {
                this.ContentBlockOperationCompleted = new System.Threading.SendOrPostCallback(this.OnContentBlockOperationCompleted);
            }
            this.InvokeAsync("ContentBlock", new object[] {
                        ContentId}, this.ContentBlockOperationCompleted, userState);
        }
        
        private void OnContentBlockOperationCompleted(object arg) {
            // Without a subscriber, the content and any error are discarded.
            if ((this.ContentBlockCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ContentBlockCompleted(this, new ContentBlockCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// OverrideID is a string, not a number, and a null Xslt or OverrideID is sent as written.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ContentBlockEx", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ContentBlockEx(long ContentId, string Xslt, string OverrideID) {
            // All three values are sent by position and must follow the parameter order of
            // ContentBlockEx.
            object[] results = this.Invoke("ContentBlockEx", new object[] {
                        ContentId,
                        Xslt,
                        OverrideID});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, with the same limit on overlapping calls.
        /// </summary>
        public void ContentBlockExAsync(long ContentId, string Xslt, string OverrideID) {
            this.ContentBlockExAsync(ContentId, Xslt, OverrideID, null);
        }
        
        public void ContentBlockExAsync(long ContentId, string Xslt, string OverrideID, object userState) {
            if ((this.ContentBlockExOperationCompleted == null)) {
                this.ContentBlockExOperationCompleted = new System.Threading.SendOrPostCallback(this.OnContentBlockExOperationCompleted);
            }
            this.InvokeAsync("ContentBlockEx", new object[] {
                        ContentId,
                        Xslt,
                        OverrideID}, this.ContentBlockExOperationCompleted, userState);
        }
        
        private void OnContentBlockExOperationCompleted(object arg) {
            // Without a subscriber, the content and any error are discarded.
            if ((this.ContentBlockExCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ContentBlockExCompleted(this, new ContentBlockExCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Same nullable return as GetCollection: a nil response element gives null, not an empty
        /// ShowContentResult.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/GetContentBlock", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        [return: System.Xml.Serialization.XmlElementAttribute(IsNullable=true)]
        public ShowContentResult GetContentBlock(long ContentId) {
            object[] results = this.Invoke("GetContentBlock", new object[] {
                        ContentId});
            return ((ShowContentResult)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, with the same limit on overlapping calls.
        /// </summary>
        public void GetContentBlockAsync(long ContentId) {
            this.GetContentBlockAsync(ContentId, null);
        }
        
        public void GetContentBlockAsync(long ContentId, object userState) {
            // The callback is cached once per proxy, as above.
            if ((this.GetContentBlockOperationCompleted == null)) {
                this.GetContentBlockOperationCompleted = new System.Threading.SendOrPostCallback(this.OnGetContentBlockOperationCompleted);
            }
            this.InvokeAsync("GetContentBlock", new object[] {
                        ContentId}, this.GetContentBlockOperationCompleted, userState);
        }
        
        private void OnGetContentBlockOperationCompleted(object arg) {
            // Without a subscriber, the result and any error are discarded.
            if ((this.GetContentBlockCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.GetContentBlockCompleted(this, new GetContentBlockCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// Every int parameter is always sent. There is no way to leave one out, so zero goes on
        /// the wire as a real value.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ListSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ListSummary(string Folder, int Recursive, int ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList) {
            // The nine values are bound to request elements purely by position. Swapping two
            // string arguments here, such as StyleInfo and OrderBy, still compiles and serializes
            // without error, but sends each value under the wrong element name.
            object[] results = this.Invoke("ListSummary", new object[] {
                        Folder,
                        Recursive,
                        ShowSummary,
                        StyleInfo,
                        OrderBy,
                        ShowInfo,
                        MaxNumber,
                        ObjType,
                        OptionList});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState and carries the same one-pending-call limit as the
        /// other short overloads.
        /// </summary>
        public void ListSummaryAsync(string Folder, int Recursive, int ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList) {
            this.ListSummaryAsync(Folder, Recursive, ShowSummary, StyleInfo, OrderBy, ShowInfo, MaxNumber, ObjType, OptionList, null);
        }
        
        public void ListSummaryAsync(string Folder, int Recursive, int ShowSummary, string StyleInfo, string OrderBy, string ShowInfo, int MaxNumber, string ObjType, string OptionList, object userState) {
            if ((this.ListSummaryOperationCompleted == null)) {
                this.ListSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnListSummaryOperationCompleted);
            }
            // This must list the same nine values in the same order as the blocking ListSummary,
            // or the two forms send different requests for the same arguments.
            this.InvokeAsync("ListSummary", new object[] {
                        Folder,
                        Recursive,
                        ShowSummary,
                        StyleInfo,
                        OrderBy,
                        ShowInfo,
                        MaxNumber,
                        ObjType,
                        OptionList}, this.ListSummaryOperationCompleted, userState);
        }
        
        private void OnListSummaryOperationCompleted(object arg) {
            // Without a subscriber, the summary and any error are discarded.
            if ((this.ListSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ListSummaryCompleted(this, new ListSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ShowRandomSummary", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ShowRandomSummary(long CollectionID) {
            // The parameter is spelled CollectionID here but CollectionId elsewhere. Each is sent
            // as spelled, so the two must not be unified.
            object[] results = this.Invoke("ShowRandomSummary", new object[] {
                        CollectionID});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, with the same limit on overlapping calls.
        /// </summary>
        public void ShowRandomSummaryAsync(long CollectionID) {
            this.ShowRandomSummaryAsync(CollectionID, null);
        }
        
        public void ShowRandomSummaryAsync(long CollectionID, object userState) {
            // The callback is cached once per proxy, as above.
            if ((this.ShowRandomSummaryOperationCompleted == null)) {
                this.ShowRandomSummaryOperationCompleted = new System.Threading.SendOrPostCallback(this.OnShowRandomSummaryOperationCompleted);
            }
            this.InvokeAsync("ShowRandomSummary", new object[] {
                        CollectionID}, this.ShowRandomSummaryOperationCompleted, userState);
        }
        
        private void OnShowRandomSummaryOperationCompleted(object arg) {
            // Without a subscriber, the summary and any error are discarded.
            if ((this.ShowRandomSummaryCompleted != null)) {
                System.Web.Services.Protocols.InvokeCompletedEventArgs invokeArgs = ((System.Web.Services.Protocols.InvokeCompletedEventArgs)(arg));
                this.ShowRandomSummaryCompleted(this, new ShowRandomSummaryCompletedEventArgs(invokeArgs.Results, invokeArgs.Error, invokeArgs.Cancelled, invokeArgs.UserState));
            }
        }
        
        /// <summary>
        /// The element names are sent exactly as the parameters are spelled, including the
        /// lower-case xsltid. Keep the casing as it is, since the service matches names
        /// case-sensitively.
        /// </summary>
        [System.Web.Services.Protocols.SoapDocumentMethodAttribute("http://www.jallavik.com/cms/WebService/ContentWS/ShowRandomContent", RequestNamespace="http://www.jallavik.com/cms/WebService/ContentWS", ResponseNamespace="http://www.jallavik.com/cms/WebService/ContentWS", Use=System.Web.Services.Description.SoapBindingUse.Literal, ParameterStyle=System.Web.Services.Protocols.SoapParameterStyle.Wrapped)]
        public string ShowRandomContent(long CollectionId, long xsltid) {
            object[] results = this.Invoke("ShowRandomContent", new object[] {
                        CollectionId,
                        xsltid});
            return ((string)(results[0]));
        }
        
        /// <summary>
        /// This forwards with a null userState, so only one call without state may be pending at a
        /// time.
        /// </summary>
        public void ShowRandomContentAsync(long CollectionId, long xsltid) {
            this.ShowRandomContentAsync(CollectionId, xsltid, null);
        }
    }
}
