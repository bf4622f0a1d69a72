namespace Jallavik.WindowsServices.Core.ContentService
{
    using System;
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public class ForumContentReturn {
        
        private ContentData contentDataItemField;
        
        private string domainProductionField;
        
        private ReplyItem[] replyArrayField;
        
        private string fileNameField;
        
        private string quicklinkField;
        
        private string blogIdField;
        
        private int currentPageField;
        
        private int totalPagesField;
        
        /// <remarks/>
        public ContentData ContentDataItem {
            get {
                return this.contentDataItemField;
            }
            set {
                this.contentDataItemField = value;
            }
        }
        
        /// <remarks/>
        public string DomainProduction {
            get {
                return this.domainProductionField;
            }
            set {
                this.domainProductionField = value;
            }
        }
        
        /// <remarks/>
        public ReplyItem[] ReplyArray {
            get {
                return this.replyArrayField;
            }
            set {
                this.replyArrayField = value;
            }
        }
        
        /// <remarks/>
        public string FileName {
            get {
                return this.fileNameField;
            }
            set {
                this.fileNameField = value;
            }
        }
        
        /// <remarks/>
        public string Quicklink {
            get {
                return this.quicklinkField;
            }
            set {
                this.quicklinkField = value;
            }
        }
        
        /// <remarks/>
        public string BlogId {
            get {
                return this.blogIdField;
            }
            set {
                this.blogIdField = value;
            }
        }
        
        /// <remarks/>
        public int CurrentPage {
            get {
                return this.currentPageField;
            }
            set {
                this.currentPageField = value;
            }
        }
        
        /// <remarks/>
        public int TotalPages {
            get {
                return this.totalPagesField;
            }
            set {
                this.totalPagesField = value;
            }
        }
    }
}
