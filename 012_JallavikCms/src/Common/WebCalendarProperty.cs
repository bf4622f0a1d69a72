namespace Jallavik.Cms.Common
{
    /// <summary>
    /// This typed enum is used specify a property to retreive by.
    /// </summary>
    public enum WebCalendarProperty
    {
        /// <summary>
        /// Values follow declaration order, so add new members last.
        /// </summary>
        Id,
        ParentId,
        FolderName,
        Description,
        FolderPath,

        // The calendar's names: the same fields under another name share their value.
        CalendarId = Id,
        Title = FolderName,
        Path = FolderPath,
        PermissionInherited = FolderPath + 1,
        PermissionSet,
        XmlInherited,
        XmlSet,
        StylesheetName,
        ApprovalMethod,
        IsMetaInherited,
        MetaInheritedSet,
        StagingHostDomainName,
        ProductionHostDomainName,
        IsSitemapInherited,
        SitemapSet,
        IsTaxonomyInherited,
        TaxonomySet,
        FlagDefinitionInherited,
        FlagDefinitionSet,
        IsCategoryRequired,
        HasChildren,
        AliasInherited,
        AliasSet,
        AliasRequired,
        TemplateFileName,
        IsTemplateInherited,
        TotalContent,
        PrivateContent,
        FolderType,
        IsDomainFolder
    }
}
