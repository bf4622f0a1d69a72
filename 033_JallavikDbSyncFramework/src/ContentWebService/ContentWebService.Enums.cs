namespace Jallavik.DbSync.Framework.ContentWebService {
    using System.Xml.Serialization;
    using System;
    using System.Xml.Serialization;
    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum CMSContentSubtype {
        
        /// <remarks/>
        AllTypes,
        
        /// <remarks/>
        Content,
        
        /// <remarks/>
        PageBuilderData,
        
        /// <remarks/>
        WebEvent,
        
        /// <remarks/>
        PageBuilderMasterData,
    }

    /// <remarks/>
    [System.SerializableAttribute()]
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum CMSEndDateAction {
        
        /// <remarks/>
        Undefined,
        
        /// <remarks/>
        Archive_Expire,
        
        /// <remarks/>
        Archive_Display,
        
        /// <remarks/>
        Refresh_Report,
    }
}
