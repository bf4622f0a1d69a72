namespace Jallavik.Cms.Analytics.Providers.WebTrends.TrendReport {
    using System.Xml.Serialization;

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    [System.Xml.Serialization.XmlRootAttribute(Namespace="", IsNullable=false)]
    public class dimensionalreport {
        
        private dimensionalreportDefinition definitionField;
        
        private dimensionalreportRow[] dataField;

        public dimensionalreportDefinition definition {
            get {
                return this.definitionField;
            }
            set {
                this.definitionField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("row", IsNullable=false)]
        public dimensionalreportRow[] data {
            get {
                return this.dataField;
            }
            set {
                this.dataField = value;
            }
        }
        public string rawXml { get; set; }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dimensionalreportDefinition {
        
        private ushort accountidField;
        
        private string profileidField;
        
        private string idField;
        
        private string nameField;
        
        private bool isrealtimeField;
        
        private string typeField;
        
        private dimensionalreportDefinitionProperty[] propertiesField;
        
        private dimensionalreportDefinitionDimension dimensionField;
        
        private dimensionalreportDefinitionMeasure[] measuresField;

        public ushort accountid {
            get {
                return this.accountidField;
            }
            set {
                this.accountidField = value;
            }
        }
        
        public string profileid {
            get {
                return this.profileidField;
            }
            set {
                this.profileidField = value;
            }
        }
        
        public string id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public bool isrealtime {
            get {
                return this.isrealtimeField;
            }
            set {
                this.isrealtimeField = value;
            }
        }
        
        public string type {
            get {
                return this.typeField;
            }
            set {
                this.typeField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("property", IsNullable=false)]
        public dimensionalreportDefinitionProperty[] properties {
            get {
                return this.propertiesField;
            }
            set {
                this.propertiesField = value;
            }
        }
        
        public dimensionalreportDefinitionDimension dimension {
            get {
                return this.dimensionField;
            }
            set {
                this.dimensionField = value;
            }
        }
        
        [System.Xml.Serialization.XmlArrayItemAttribute("measure", IsNullable=false)]
        public dimensionalreportDefinitionMeasure[] measures {
            get {
                return this.measuresField;
            }
            set {
                this.measuresField = value;
            }
        }
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("xsd", "2.0.50727.3038")]
    [System.SerializableAttribute()]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Xml.Serialization.XmlTypeAttribute(AnonymousType=true)]
    public class dimensionalreportDefinitionMeasure {
        
        private string nameField;
        
        private string accumulationtypeField;
        
        private string idField;
        
        private byte columnidField;
        
        private bool allowtotalsField;
        
        private bool sortableField;

        public string name {
            get {
                return this.nameField;
            }
            set {
                this.nameField = value;
            }
        }
        
        public string accumulationtype {
            get {
                return this.accumulationtypeField;
            }
            set {
                this.accumulationtypeField = value;
            }
        }
        
        public string id {
            get {
                return this.idField;
            }
            set {
                this.idField = value;
            }
        }
        
        public byte columnid {
            get {
                return this.columnidField;
            }
            set {
                this.columnidField = value;
            }
        }
        
        public bool allowtotals {
            get {
                return this.allowtotalsField;
            }
            set {
                this.allowtotalsField = value;
            }
        }
        
        public bool sortable {
            get {
                return this.sortableField;
            }
            set {
                this.sortableField = value;
            }
        }
    }
}
