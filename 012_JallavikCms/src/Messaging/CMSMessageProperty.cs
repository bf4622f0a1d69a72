namespace Jallavik.Cms.Messaging
{
    /// <summary>
    /// Fields of a system message usable as criteria keys; each message belongs to a language and a
    /// site.
    /// </summary>
    public enum CmsMessageProperty
    {
        Id, 
        IsDefault, 
        LanguageId, 
        Title, 
        HtmlBody, 
        TextBody, 
        Subject, 
        MessageTypeId, 
        MessageTypeScope, 
        MessageTypeName, 
        SiteId,

        // The names the business objects of part 005 give these properties.
        MessageType = MessageTypeId,
        IsDefaultMessage = IsDefault
    }
}
