#pragma warning disable 1591

namespace Jallavik.Sync.Communication.ContentServiceReference {
    using System;
    
    public partial class ContentServiceHttpGetClient : System.ServiceModel.ClientBase<Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet>, Jallavik.Sync.Communication.ContentServiceReference.ContentServiceHttpGet {
        
        private object[] OnEndSolraRexNewFolder(System.IAsyncResult result) {
            string retVal = this.EndSolraRexNewFolder(result);
            return new object[] {
                    retVal};
        }
        
        private void OnSolraRexNewFolderCompleted(object state) {
            if ((this.solraRexNewFolderCompleted != null)) {
                InvokeAsyncCompletedEventArgs e = ((InvokeAsyncCompletedEventArgs)(state));
                this.solraRexNewFolderCompleted(this, new SolraRexNewFolderCompletedEventArgs1(e.Results, e.Error, e.Cancelled, e.UserState));
            }
        }

        public void SolraRexNewFolderAsync(string id, string title) {
            this.SolraRexNewFolderAsync(id, title, null);
        }
        
        public void SolraRexNewFolderAsync(string id, string title, object userState) {
            if ((this.onBeginSolraRexNewFolderDelegate == null)) {
                this.onBeginSolraRexNewFolderDelegate = new BeginOperationDelegate(this.OnBeginSolraRexNewFolder);
            }
            if ((this.onEndSolraRexNewFolderDelegate == null)) {
                this.onEndSolraRexNewFolderDelegate = new EndOperationDelegate(this.OnEndSolraRexNewFolder);
            }
            if ((this.onSolraRexNewFolderCompletedDelegate == null)) {
                this.onSolraRexNewFolderCompletedDelegate = new System.Threading.SendOrPostCallback(this.OnSolraRexNewFolderCompleted);
            }
            base.InvokeAsync(this.onBeginSolraRexNewFolderDelegate, new object[] {
                        id,
                        title}, this.onEndSolraRexNewFolderDelegate, this.onSolraRexNewFolderCompletedDelegate, userState);
        }
    }
    
    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public class CopyContentRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string Id;

        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string Folder;
        
        public CopyContentRequest1() {
        }
        
        public CopyContentRequest1(string Id, string Folder) {
            this.Id = Id;
            this.Folder = Folder;
        }
    }
    
    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public class CheckContentOutRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string Id;

        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=1)]
        public string language;
        
        public CheckContentOutRequest1() {
        }
        
        public CheckContentOutRequest1(string Id, string language) {
            this.Id = Id;
            this.language = language;
        }
    }



    [System.Diagnostics.DebuggerStepThrough()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
    [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
    [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
    public class CanAddToFolderRequest1 {
        
        [System.ServiceModel.MessageBodyMemberAttribute(Namespace="", Order=0)]
        public string folderId;
        
        public CanAddToFolderRequest1() {
        }
        
        public CanAddToFolderRequest1(string folderId) {
            this.folderId = folderId;
        }
    }


        
        [System.Diagnostics.DebuggerStepThrough()]
        [System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")]
        [System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)]
        [System.ServiceModel.MessageContractAttribute(IsWrapped=false)]
        public class CanAddToFolderResponse1 {

            [System.ServiceModel.MessageBodyMemberAttribute(Namespace="http://www.webservices.example/webservices/", Order=0)]
            public bool boolean;

            public CanAddToFolderResponse1() {
            }

            public CanAddToFolderResponse1(bool boolean) {
                this.boolean = boolean;
            }
        }



}

#pragma warning restore 1591
