using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// FolderProperty is an object that the Folder Entity
    /// field names
    /// </summary>
    public enum FolderProperty
    {
        /// <summary>
        /// Field names used for sorting and filtering folders.
        /// </summary>
        Id,
        ParentId,
        FolderName,
        FolderPath,
        IsDomainFolder,
        Description,
        IsPrivate,
        FolderType,
        IsCommunityFolder,
        IsHidden,
        /// <summary>
        /// The names the folder DAL and its callers use: the first ones name the members above, the others are columns of the folder list view.
        /// </summary>
        IdProperty = Id,
        ParentIdProperty = ParentId,
        NameProperty = FolderName,
        DescriptionProperty = Description,
        NameWithPathProperty = FolderPath,
        FolderTypeProperty = FolderType,
        IsDomainFolderProperty = IsDomainFolder,
        IsHiddenProperty = IsHidden,
        PrivateContent = IsPrivate,
        Name = FolderName,
        Path = FolderPath,
        NameWithPath = FolderPath,
        Type = FolderType,
        InheritedProperty = IsHidden + 1,
        InheritedFromProperty,
        XmlInheritedProperty,
        XmlInheritedFromProperty,
        StyleSheet,
        ApprovalMethod,
        MetaInherited,
        MetaInheritedFrom,
        DomainStaging,
        DomainProduction,
        SitemapInherited,
        SitemapInheritedFrom,
        TaxonomyInherited,
        TaxonomyInheritedFrom,
        FlagInherited,
        FlagInheritedFrom,
        CategoryRequired,
        HasChildren,
        AliasInherited,
        AliasInheritedFrom,
        AliasRequie,
        TemplateFileName,
        TemplateInherited,
        TemplateInheritedFrom,
        TotalContent,
        SearchableContent,
        SearchableContentFrom,
        IsSearchableContent,
        DisplaySettings,
        DispalySettingsFrom,
        DisplaySettingsInherited,
        FolderIdWithPathProperty,
        IsStartPage
    }
}
