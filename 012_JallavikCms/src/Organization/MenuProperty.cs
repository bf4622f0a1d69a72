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
        ImageOverride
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
        ItemDescription
    }
}
