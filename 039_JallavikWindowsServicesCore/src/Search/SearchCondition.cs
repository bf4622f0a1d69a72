namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.Xml.Serialization;

    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [DebuggerStepThroughAttribute()]
    [DesignerCategoryAttribute("code")]
    [XmlTypeAttribute(Namespace="http://tempuri.org/")]
    [XmlIncludeAttribute(typeof(UserSearchCondition))]
    [XmlIncludeAttribute(typeof(ContentSearchCondition))]
    public abstract class SearchCondition {
        
        private SearchType setTypeField;

        private object setVariableField;

        private object setValueField;
        
        /// <remarks/>
        public SearchType setType {
            get {
                return this.setTypeField;
            }
            set {
                this.setTypeField = value;
            }
        }
        
        /// <remarks/>
        public object setVariable {
            get {
                return this.setVariableField;
            }
            set {
                this.setVariableField = value;
            }
        }
        
        /// <remarks/>
        public object setValue {
            get {
                return this.setValueField;
            }
            set {
                this.setValueField = value;
            }
        }
    }
}
