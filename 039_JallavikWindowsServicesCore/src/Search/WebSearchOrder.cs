namespace Jallavik.WindowsServices.Core.Search
{
    using System;
    using System.CodeDom.Compiler;
    using System.Xml.Serialization;

    /// <remarks/>
    [GeneratedCodeAttribute("System.Xml", "4.0.30319.233")]
    [SerializableAttribute()]
    [XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum WebSearchOrder {
        
        /// <remarks/>
        Title,
        
        /// <remarks/>
        Id,
        
        /// <remarks/>
        DateCreated,
        
        /// <remarks/>
        DateModified,
        
        /// <remarks/>
        Editor,
        
        /// <remarks/>
        Rank,
        
        /// <remarks/>
        ContentLanguage,
        
        /// <remarks/>
        FolderId,
        
        /// <remarks/>
        ContentType,
        
        /// <remarks/>
        MapLongitude,
        
        /// <remarks/>
        MapLatitude,
        
        /// <remarks/>
        FolderName,
        
        /// <remarks/>
        MapAddress,
        
        /// <remarks/>
        GoLiveDate,
        
        /// <remarks/>
        ExpiryDate,
        
        /// <remarks/>
        ExpiryType,
        
        /// <remarks/>
        TaxCategory,
        
        /// <remarks/>
        CMSPath,
        
        /// <remarks/>
        CMSSize,
        
        /// <remarks/>
        MapDate,
    }
}
