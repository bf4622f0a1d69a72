namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TaxonomyType {
        
        /// <remarks/>
        Content,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
}
