namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum SearchType {
        
        /// <remarks/>
        AND,
        
        /// <remarks/>
        OR,
        
        /// <remarks/>
        NOT,
        
        /// <remarks/>
        LIKE,
        
        /// <remarks/>
        NOTLIKE,
        
        /// <remarks/>
        EQUAL,
        
        /// <remarks/>
        NOTEQUAL,
        
        /// <remarks/>
        GREATERTHAN,
        
        /// <remarks/>
        LESSTHAN,
        
        /// <remarks/>
        GREATERTHANOREQUAL,
        
        /// <remarks/>
        LESSTHANOREQUAL,
        
        /// <remarks/>
        RANGE,
    }
}
