namespace Jallavik.WindowsServices.Core.ContentService
{
    using System;
    using System.CodeDom.Compiler;
    using System.Diagnostics;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    public class FlagItemData {
        
        private int idField;
        
        private int flagDefinitionIDField;
        
        private int flagDefinitionLanguageField;
        
        private int totalFlagsField;
        
        private int sortOrderField;
        
        private string nameField;
        
        private string descriptionField;
        
        /// <remarks/>
        public int ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        /// <remarks/>
        public int FlagDefinitionID {
            get {
                return this.flagDefinitionIDField;
            }
            set {
                this.flagDefinitionIDField = value;
            }
        }
        
        /// <remarks/>
        public int FlagDefinitionLanguage {
            get {
                return this.flagDefinitionLanguageField;
            }
            set {
                this.flagDefinitionLanguageField = value;
            }
        }
        
        /// <remarks/>
        public int TotalFlags {
            get {
                return this.totalFlagsField;
            }
            set {
                this.totalFlagsField = value;
            }
        }
        
        /// <remarks/>
        public int SortOrder {
            get {
                return this.sortOrderField;
            }
            set {
                this.sortOrderField = value;
            }
        }
        
        /// <remarks/>
        public string Name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        /// <remarks/>
        public string Description {
            get {
                return this.descriptionField;
            }
            set {
                this.descriptionField = value;
            }
        }
    }
}
