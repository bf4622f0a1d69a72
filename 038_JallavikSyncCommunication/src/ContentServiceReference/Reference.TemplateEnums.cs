#pragma warning disable 1591

namespace Jallavik.Sync.Communication.ContentServiceReference {
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    public enum TemplateSubType {
        
        Default,
        
        Workspace,
        
        Photos,
        
        Blog,
        
        Wireframes,
        
        Profile,
        
        Calendar,
        
        Forum,
        
        MasterLayout,
    }
    
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/webservices/")]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    public enum TemplateType {
        
        Default,
        
        User,
        
        Group,
    }
}

#pragma warning restore 1591
