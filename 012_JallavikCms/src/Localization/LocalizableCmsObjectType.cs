namespace Jallavik.Cms.Localization
{
    /// <summary>
    /// Cms object that can be localized
    /// </summary>
    public enum LocalizableCmsObjectType
    {
        /// <summary>
        /// Object kinds that can carry a language; history and asset variants are listed apart from
        /// their live counterparts.
        /// </summary>
        Content,
        DmsAsset,
        ContentHistory,
        DmsAssetHistory,
        FolderContents,
        FolderTree,
        Menu,
        MenuItem,
        Taxonomy,
        LocaleTaxonomy,
        Product,
        /// <summary>
        /// Content of an asset content type (a file), exported apart from other content.
        /// </summary>
        Asset,
        ImageAsset,
        /// <summary>
        /// Kinds that the localization export, import and taxonomy lists name.
        /// </summary>
        None,
        Unknown,
        ContentHtml,
        ContentXml,
        ContentVersion,
        ContentMetadata,
        DmsAssetVersion,
        MediaAsset,
        Analytics,
        Folder,
        FolderHtml,
        FolderXml,
        Form,
        SmartForm,
        StaticXmlConfig,
        DynamicWidget,
        StaticWidget,
        MenuSystem,
        MenuUser,
        Module,
        TaxonomySystem
    };
}
