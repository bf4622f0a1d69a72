namespace Jallavik.WindowsServices.Core.Search
{
    using System.Xml.Serialization;

    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum CustomAttributeValueTypes {
        
        /// <remarks/>
        String,
        
        /// <remarks/>
        Boolean,
        
        /// <remarks/>
        Numeric,
        
        /// <remarks/>
        Date,
        
        /// <remarks/>
        Notification,
        
        /// <remarks/>
        Category,
        
        /// <remarks/>
        CategoryProperties,
        
        /// <remarks/>
        SelectList,
        
        /// <remarks/>
        MultiSelectList,
        
        /// <remarks/>
        ThreadedDiscussion,
    }
}
