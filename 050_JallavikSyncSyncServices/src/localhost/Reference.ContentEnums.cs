namespace Jallavik.Sync.SyncServices.localhost {
    using System.Xml.Serialization;
    using System;
    using System.Web.Services.Protocols;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/cms/WebService/ContentWS")]
    public enum CMSContentType {
        
        AllTypes,
        
        Content,
        
        Forms,
        
        Archive_Content,
        
        Archive_Forms,
        
        Assets,
        
        Archive_Assets,
        
        LibraryItem,
        
        Multimedia,
        
        Archive_Media,
        
        NonLibraryContent,
        
        DiscussionTopic,
        
        CatalogEntry,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/cms/WebService/ContentWS")]
    public enum CMSContentSubtype {
        
        AllTypes,
        
        Content,
        
        PageBuilderData,
        
        WebEvent,
        
        PageBuilderMasterData,
    }
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/cms/WebService/ContentWS")]
    public enum CMSEndDateAction {
        
        Archive_Expire,
        
        Archive_Display,
        
        Refresh_Report,
    }
}
