namespace Jallavik.Cms.Analytics.Providers.WebTrends.SummaryReport {
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dimensionalreportDataRowRow {
        
        private dimensionalreportDataRowRowAttribute[] attributesField;
        
        private dimensionalreportDataRowRowMeasure[] measuresField;
        
        private dimensionalreportDataRowRowRow[] subrowsField;
        
        private string nameField;
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("attribute", IsNullable=true)]
        public dimensionalreportDataRowRowAttribute[] attributes {
            get {
                return this.attributesField;
            }
            set {
                this.attributesField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("measure", IsNullable=true)]
        public dimensionalreportDataRowRowMeasure[] measures {
            get {
                return this.measuresField;
            }
            set {
                this.measuresField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable=false)]
        public dimensionalreportDataRowRowRow[] subrows {
            get {
                return this.subrowsField;
            }
            set {
                this.subrowsField = value;
            }
        }
        
        /// <remarks/>
        [System.Xml.Serialization.XmlAttributeAttribute()]
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
    }
}
