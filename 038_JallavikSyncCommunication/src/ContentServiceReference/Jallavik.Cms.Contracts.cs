namespace Jallavik.Sync.Communication.ContentServiceReference {
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/webservices/")]
    public enum ContentMetadataType : int {
        
        HtmlTag,
        
        MetaTag,
        
        CollectionSelector,
        
        ListSummarySelector,
        
        ContentSelector,
        
        ImageSelector,
        
        LinkSelector,
        
        FileSelector,
        
        MenuSelector,
        
        UserSelector,
        
        SearchableProperty,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/webservices/")]
    public enum ContentMetadataDataType : int {
        
        Text,
        
        Number,
        
        Byte,
        
        Double,
        
        Float,
        
        Integer,
        
        Long,
        
        Short,
        
        Date,
        
        Boolean,
        
        SingleSelect,
        
        MultiSelect,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/webservices/")]
    public enum CMSContentSubtype : int {
        
        AllTypes,
        
        Content,
        
        PageBuilderData,
        
        WebEvent,
        
        PageBuilderMasterData,
    }

    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.vendor.example/webservices/")]
    public enum CMSEndDateAction : int {
        
        Undefined,
        
        Archive_Expire,
        
        Archive_Display,
        
        Refresh_Report,
    }
}
