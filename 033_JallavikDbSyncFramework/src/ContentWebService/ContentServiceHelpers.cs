using System;
using System.ServiceModel;

namespace Jallavik.DbSync.Framework.ContentWebService
{
    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "GetContentState", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class GetContentStateRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        public GetContentStateRequest()
        {
        }

        public GetContentStateRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "GetContentStateResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class GetContentStateResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public ContentStateData GetContentStateResult;

        public GetContentStateResponse()
        {
        }

        public GetContentStateResponse(ContentStateData GetContentStateResult)
        {
            this.GetContentStateResult = GetContentStateResult;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "GetContentStatus", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class GetContentStatusRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        public GetContentStatusRequest()
        {
        }

        public GetContentStatusRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "GetDomain", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class GetDomainRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        public GetDomainRequest()
        {
        }

        public GetDomainRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "MoveContentToFolder", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class MoveContentToFolderRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public string ContentID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        public string ContentLanguage;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 2)]
        public long FolderID;

        public MoveContentToFolderRequest()
        {
        }

        public MoveContentToFolderRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, string ContentID, string ContentLanguage, long FolderID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.ContentLanguage = ContentLanguage;
            this.FolderID = FolderID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "MoveContentToFolderResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class MoveContentToFolderResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public ContentData MoveContentToFolderResult;

        public MoveContentToFolderResponse()
        {
        }

        public MoveContentToFolderResponse(ContentData MoveContentToFolderResult)
        {
            this.MoveContentToFolderResult = MoveContentToFolderResult;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "PublishContent", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class PublishContentRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        public long FolderID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 2)]
        public int ContentLanguage;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 3)]
        public string DontCreateTask;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 4)]
        public long UserID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 5)]
        public string TaskTitle;

        public PublishContentRequest()
        {
        }

        public PublishContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID, int ContentLanguage, string DontCreateTask, long UserID, string TaskTitle)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.FolderID = FolderID;
            this.ContentLanguage = ContentLanguage;
            this.DontCreateTask = DontCreateTask;
            this.UserID = UserID;
            this.TaskTitle = TaskTitle;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "PublishContentResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class PublishContentResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public bool PublishContentResult;

        public PublishContentResponse()
        {
        }

        public PublishContentResponse(bool PublishContentResult)
        {
            this.PublishContentResult = PublishContentResult;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "RenameContent", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class RenameContentRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        public string Title;

        public RenameContentRequest()
        {
        }

        public RenameContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, string Title)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.Title = Title;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "SubmitForDelete", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class SubmitForDeleteRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        public long FolderID;

        public SubmitForDeleteRequest()
        {
        }

        public SubmitForDeleteRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID, long FolderID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
            this.FolderID = FolderID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "UndoCheckout", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class UndoCheckoutRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long ContentID;

        public UndoCheckoutRequest()
        {
        }

        public UndoCheckoutRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long ContentID)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.ContentID = ContentID;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "UndoCheckoutResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class UndoCheckoutResponse
    {
        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public bool UndoCheckoutResult;

        public UndoCheckoutResponse()
        {
        }

        public UndoCheckoutResponse(bool UndoCheckoutResult)
        {
            this.UndoCheckoutResult = UndoCheckoutResult;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "NotifySubscriptionForSynchronizedContent", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class NotifySubscriptionForSynchronizedContentRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long startVersion;

        public NotifySubscriptionForSynchronizedContentRequest()
        {
        }

        public NotifySubscriptionForSynchronizedContentRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.startVersion = startVersion;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "NotifySubscriptionForSynchronizedContentByType", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class NotifySubscriptionForSynchronizedContentByTypeRequest
    {
        [MessageHeader(Namespace = "http://tempuri.org/")]
        public AuthenticationHeader AuthenticationHeader;

        [MessageHeader(Namespace = "http://tempuri.org/")]
        public RequestInfoParameters RequestInfoParameters;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 0)]
        public long startVersion;

        [MessageBodyMember(Namespace = "http://tempuri.org/", Order = 1)]
        public int syncType;

        public NotifySubscriptionForSynchronizedContentByTypeRequest()
        {
        }

        public NotifySubscriptionForSynchronizedContentByTypeRequest(AuthenticationHeader AuthenticationHeader, RequestInfoParameters RequestInfoParameters, long startVersion, int syncType)
        {
            this.AuthenticationHeader = AuthenticationHeader;
            this.RequestInfoParameters = RequestInfoParameters;
            this.startVersion = startVersion;
            this.syncType = syncType;
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Advanced)]
    [MessageContract(WrapperName = "NotifySubscriptionForSynchronizedContentByTypeResponse", WrapperNamespace = "http://tempuri.org/", IsWrapped = true)]
    public class NotifySubscriptionForSynchronizedContentByTypeResponse
    {
        public NotifySubscriptionForSynchronizedContentByTypeResponse()
        {
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class GetContentForEditingCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        public GetContentForEditingCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) :
                base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ContentEditData Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((ContentEditData)(this.results[0]));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class GetAddViewLanguageCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        public GetAddViewLanguageCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public LanguageData[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((LanguageData[])(this.results[0]));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class GetAllTemplatesCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        public GetAllTemplatesCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public TemplateData[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((TemplateData[])(this.results[0]));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class GetAllUnassignedItemApprovalsCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        public GetAllUnassignedItemApprovalsCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ApprovalData[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((ApprovalData[])(this.results[0]));
            }
        }
    }

    [System.Diagnostics.DebuggerStepThrough]
    [System.CodeDom.Compiler.GeneratedCode("System.ServiceModel", "4.0.0.0")]
    public class GetChildContentCompletedEventArgs : System.ComponentModel.AsyncCompletedEventArgs
    {
        private object[] results;

        public GetChildContentCompletedEventArgs(object[] results, System.Exception exception, bool cancelled, object userState) : base(exception, cancelled, userState)
        {
            this.results = results;
        }

        public ContentData[] Result
        {
            get
            {
                this.RaiseExceptionIfNecessary();
                return ((ContentData[])(this.results[0]));
            }
        }
    }
}
