namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum WebSearchResultType {
        
        /// <remarks/>
        html,
        
        /// <remarks/>
        dataTable,
        
        /// <remarks/>
        xml,
    }
}
