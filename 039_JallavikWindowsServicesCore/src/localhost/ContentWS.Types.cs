// Completes the service reference of the content web service (ContentWS.asmx): the result and
// enumeration types its client names, as the generator writes them, with the members the
// service's schema gives them.
namespace Jallavik.WindowsServices.Core.localhost {
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(TeaserResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(ShowContentResult))]
    [System.Xml.Serialization.XmlIncludeAttribute(typeof(CollectionItemsResult))]
    public class Result {
        
        /// <remarks/>
        public int ErrorCode { get; set; }
        
        /// <remarks/>
        public string ErrorMessage { get; set; }
        
        /// <remarks/>
        public string InfoMessage { get; set; }
        
        /// <remarks/>
        public int Count { get; set; }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class TeaserResult : Result {
        
        /// <remarks/>
        [System.Xml.Serialization.XmlElementAttribute("Item")]
        public ContentBase[] Item { get; set; }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class ShowContentResult : Result {
        
        /// <remarks/>
        public ShowContentBlock Item { get; set; }
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public class CollectionItemsResult : Result {
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum JobType {
        
        /// <remarks/>
        JobType_LinkChecker,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum CMSContentType {
        AllTypes, Content, Forms, Archive_Content, Archive_Forms, Assets, Archive_Assets, LibraryItem,
        Multimedia, Archive_Media, NonLibraryContent, DiscussionTopic, CatalogEntry,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum CMSContentSubtype {
        AllTypes, Content, PageBuilderData, WebEvent, PageBuilderMasterData,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum CMSEndDateAction {
        Archive_Expire, Archive_Display, Refresh_Report,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://www.jallavik.com/cms/WebService/ContentWS")]
    public enum ItemStatus {
        All, PendingStart, PendingExpiration, Approved, Expired, Submitted, CheckedOut, CheckedIn, PendingDelete,
    }
}
