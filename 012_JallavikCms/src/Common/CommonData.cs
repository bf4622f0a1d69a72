namespace Jallavik.Cms
{
    using System;
    using System.Runtime.Serialization;
    using Jallavik.Cms.Common;

    /// <summary>A page template: the file that renders content, its kind and its page layout.</summary>
    [Serializable]
    [DataContract]
    public class TemplateData : CmsData<TemplateData>
    {
        /// <summary>The template file's path, relative to the site.</summary>
        [DataMember]
        public string FileName { get; set; }

        [DataMember]
        public string TemplateName { get; set; }

        [DataMember]
        public string Description { get; set; }

        /// <summary>The path of the template's preview image.</summary>
        [DataMember]
        public string Thumbnail { get; set; }

        [DataMember]
        public EkEnumeration.TemplateType Type { get; set; }

        [DataMember]
        public EkEnumeration.TemplateSubType SubType { get; set; }

        /// <summary>The page layout the template is made from; 0 for none.</summary>
        [DataMember]
        public long MasterLayoutID { get; set; }

        [DataMember]
        public bool IsToolbarEnabled { get; set; }
    }

    /// <summary>An email message text (subject and body) that notifications send.</summary>
    [Serializable]
    [DataContract]
    public class EmailMessageData
    {
        [DataMember]
        public long Id { get; set; }

        [DataMember]
        public string Title { get; set; }

        [DataMember]
        public string Subject { get; set; }

        [DataMember]
        public string Text { get; set; }

        [DataMember]
        public int LanguageId { get; set; }

        [DataMember]
        public EkEnumeration.EmailMessageTypes Type { get; set; }

        [DataMember]
        public bool IsDefault { get; set; }
    }

    /// <summary>The page of a tree to read: as <see cref="PagingInfo"/>, and how many levels deep.</summary>
    [Serializable]
    public class TreePagingInfo : PagingInfo
    {
        /// <summary>How many levels below the root to read; 0 for all.</summary>
        public int Depth { get; set; }
    }
}

namespace Jallavik.Cms.Common
{
    using System;
    using System.Runtime.Serialization;

    [Serializable, DataContract]
    public class TemplateCriteria : Criteria<TemplateDataProperty>
    {
    }

    /// <summary>Selects calendar events.</summary>
    [Serializable, DataContract]
    public class WebEventCriteria : Criteria<EventProperty>
    {
        public WebEventCriteria() { }
        public WebEventCriteria(EventProperty orderByField, EkEnumeration.OrderByDirection orderByDirection) : base(orderByField, orderByDirection) { }
    }
}

namespace Jallavik.Cms.Content.Targeting
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>A category of Facebook pages that targeting rules test a user's likes against.</summary>
    [Serializable]
    [DataContract]
    public class FacebookCategoryData : CmsData<FacebookCategoryData>
    {
        /// <summary>The label the likes rule offers.</summary>
        [DataMember]
        [Microsoft.Practices.EnterpriseLibrary.Validation.Validators.StringLengthValidator(1, 255, MessageTemplate = "Name is required and has a maximum length of 255.")]
        public string Name { get; set; }

        /// <summary>The value the likes rule matches a like's category against.</summary>
        [DataMember]
        [Microsoft.Practices.EnterpriseLibrary.Validation.Validators.StringLengthValidator(1, 255, MessageTemplate = "Code is required and has a maximum length of 255.")]
        public string Code { get; set; }

        [DataMember]
        public long SiteId { get; set; }

        [DataMember]
        public bool IsEnabled { get; set; }
    }
}
