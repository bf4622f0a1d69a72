namespace Jallavik.Cms.Organization
{
    /// <summary>
    /// Menu property keys for criteria. Add members only at the end so existing ordinal values stay
    /// stable.
    /// </summary>
    public enum MenuProperty
    {
        Id,
        Text,
        Description,
        Href,
        Type,
        AssociatedFolders,
        AssociatedTemplates,
        LanguageId,
        ImageOverride,
        /// <summary>
        /// The names the menu DAL uses.
        /// </summary>
        Lang = LanguageId,
        FolderId = ImageOverride + 1
    }

    /// <summary>
    /// Menu item property keys. Add members only at the end so existing ordinal values stay stable.
    /// </summary>
    public enum MenuItemProperty
    {
        ItemId,
        MenuItemId,
        ItemType,
        Title,
        MenuId,
        MenuName,
        LanguageId,
        ItemDescription,
        /// <summary>
        /// The names the menu DAL uses: the first ones name the members above, the others are columns of the menu item view.
        /// </summary>
        Id = ItemId,
        Language = LanguageId,
        ParentMenuName = MenuName,
        ParentId = ItemDescription + 1,
        OrderLocation,
        Href,
        Target,
        ImagePath,
        ImageOverride,
        MenuImagePath,
        MenuImageOverride,
        FolderId,
        Template,
        AssociatedFolderIds,
        AssociatedTemplateNames,
        ContentTitle,
        FileName,
        Private,
        AliasPageName,
        FileName2,
        LinkType,
        LibTitle,
        ContentType,
        ProductionHost,
        StagingHost
    }
}
