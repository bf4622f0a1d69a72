namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum TemplateDataProperty
    {
        /// <summary>
        /// Id is 0 and therefore the default property for an unset value.
        /// </summary>
        Id,
        TemplateName,
        FileName,
        Thumbnail,
        Type,
        SubType,
        Description,
        MasterLayoutID,
        IsToolbarEnabled
    }
}
