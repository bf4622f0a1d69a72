#pragma warning disable 1591

namespace Jallavik.Sync.SyncServices.Search {
    using System.Web.Services;
    using System.ComponentModel;
    using System.Web.Services.Protocols;
    using System;
    using System.Xml.Serialization;
    
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchCompletedEventHandler(object sender, SearchCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchForCategoriesCompletedEventHandler(object sender, SearchForCategoriesCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void Search2CompletedEventHandler(object sender, Search2CompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void Search1CompletedEventHandler(object sender, Search1CompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ExecuteSearchCompletedEventHandler(object sender, ExecuteSearchCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void ExecuteSearch1CompletedEventHandler(object sender, ExecuteSearch1CompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "4.0.30319.1")]
    public delegate void SearchTableCompletedEventHandler(object sender, SearchTableCompletedEventArgs e);
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum SearchForType {
        
        /// <remarks/>
        Content,
        
        /// <remarks/>
        Map,
        
        /// <remarks/>
        Taxonomy,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Tags,
        
        /// <remarks/>
        ECom,
        
        /// <remarks/>
        PageBuilder,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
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
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum SearchDocumentType {
        
        /// <remarks/>
        all,
        
        /// <remarks/>
        html,
        
        /// <remarks/>
        documents,
        
        /// <remarks/>
        images,
        
        /// <remarks/>
        multiMedia,
        
        /// <remarks/>
        discussionForum,
        
        /// <remarks/>
        tags,
        
        /// <remarks/>
        products,
        
        /// <remarks/>
        pageBuilder,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum MetaOperator {
        
        /// <remarks/>
        and,
        
        /// <remarks/>
        or,
        
        /// <remarks/>
        andnot,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TaxonomyOperator {
        
        /// <remarks/>
        and,
        
        /// <remarks/>
        or,
        
        /// <remarks/>
        not,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TaxonomyType {
        
        /// <remarks/>
        Content,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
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
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TemplateSubType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        Workspace,
        
        /// <remarks/>
        Photos,
        
        /// <remarks/>
        Blog,
        
        /// <remarks/>
        Wireframes,
        
        /// <remarks/>
        Profile,
        
        /// <remarks/>
        Calendar,
        
        /// <remarks/>
        Forum,
        
        /// <remarks/>
        MasterLayout,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum TemplateType {
        
        /// <remarks/>
        Default,
        
        /// <remarks/>
        User,
        
        /// <remarks/>
        Group,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
    public enum MetaComparer {
        
        /// <remarks/>
        equalTo,
        
        /// <remarks/>
        notEqualTo,
        
        /// <remarks/>
        greaterThan,
        
        /// <remarks/>
        lessThan,
        
        /// <remarks/>
        greaterThanEqual,
        
        /// <remarks/>
        lessThanEqual,
        
        /// <remarks/>
        range,
    }
    
    /// <remarks/>
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.0.30319.225")]
    [System.SerializableAttribute()]
    [System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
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
#pragma warning restore 1591
