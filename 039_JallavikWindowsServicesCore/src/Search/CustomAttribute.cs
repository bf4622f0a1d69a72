namespace Jallavik.WindowsServices.Core.Search
{
    using System.Diagnostics;
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public class CustomAttribute {
        
        private string idField;
        
        private long dataIDField;
        
        private string nameField;
        
        private object valueField;
        
        private CustomAttributeValueTypes valueTypeField;
        
        private bool requiredField;
        
        private int languageField;
        
        private int tagTypeField;
        
        private bool isListField;
        
        private bool isDisplayedInJallavikExplorerField;
        
        private bool doesAtrributeExistField;
        
        /// <remarks/>
        public string ID {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        /// <remarks/>
        public long DataID {
            get {
                return this.dataIDField;
            }
            set {
                this.dataIDField = value;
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
        public object Value {
            get {
                return this.valueField;
            }
            set {
                this.valueField = value;
            }
        }
        
        /// <remarks/>
        public CustomAttributeValueTypes ValueType {
            get {
                return this.valueTypeField;
            }
            set {
                this.valueTypeField = value;
            }
        }
        
        /// <remarks/>
        public bool Required {
            get {
                return this.requiredField;
            }
            set {
                this.requiredField = value;
            }
        }
        
        /// <remarks/>
        public int Language {
            get {
                return this.languageField;
            }
            set {
                this.languageField = value;
            }
        }
        
        /// <remarks/>
        public int TagType {
            get {
                return this.tagTypeField;
            }
            set {
                this.tagTypeField = value;
            }
        }
        
        /// <remarks/>
        public bool IsList {
            get {
                return this.isListField;
            }
            set {
                this.isListField = value;
            }
        }
        
        /// <remarks/>
        public bool IsDisplayedInJallavikExplorer {
            get {
                return this.isDisplayedInJallavikExplorerField;
            }
            set {
                this.isDisplayedInJallavikExplorerField = value;
            }
        }
        
        /// <remarks/>
        public bool DoesAtrributeExist {
            get {
                return this.doesAtrributeExistField;
            }
            set {
                this.doesAtrributeExistField = value;
            }
        }
    }
}
