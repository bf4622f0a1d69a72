/*
 * Extends a tree node with folder settings: template, stylesheet, approval, metadata, flags,
 * search, sitemap, taxonomy, alias and display settings, plus domain values and a content count.
 * Many settings pair a bool that marks inheritance with a long InheritedFrom value. Both halves of
 * each pair have to be kept consistent whenever either one changes.
 */
namespace Jallavik.Cms.Framework.UI.Tree
{
    public interface IFolderTreeNode : ITreeNode
    {
        long TemplateId { get; set; }
        string NameWithPath { get; set; }
        string Description { get; set; }
        /// <summary>
        /// Inherited and InheritedFrom form the general inheritance pair. IsPermissionsInherited is
        /// a separate flag with no matching source value.
        /// </summary>
        bool Inherited { get; set; }
        bool IsPermissionsInherited { get; set; }
        bool IsHidden { get; set; }
        long InheritedFrom { get; set; }
        bool PrivateContent { get; set; }
        bool IsXmlInherited { get; set; }
        long XmlInheritedFrom { get; set; }
        string StyleSheet { get; set; }
        string TemplateFileName { get; set; }
        bool StyleSheetInherited { get; set; }
        bool TemplateInherited { get; set; }
        long TemplateInheritedFrom { get; set; }
        int ApprovalMethod { get; set; }
        string ApprovalType { get; set; }
        long MetaInheritedFrom { get; set; }
        bool MetaInherited { get; set; }
        bool PublishPdfActive { get; set; }
        int TotalContent { get; set; }
        bool IsDomainFolder { get; set; }
        string DomainStaging { get; set; }
        string DomainProduction { get; set; }
        int FolderType { get; set; }
        bool IsSitemapInherited { get; set; }
        bool IsCommunityFolder { get; set; }
        bool IsTaxonomyInherited { get; set; }
        bool IsAliasInherited { get; set; }
        bool AliasRequired { get; set; }
        long FlagInheritedFrom { get; set; }
        bool IsFlagInherited { get; set; }
        bool IsCategoryRequired { get; set; }
        /// <summary>
        /// IsContentSearchableInheritedFrom is a long despite its Is prefix. Like the other
        /// InheritedFrom values, it pairs with its bool flag, here IsContentSearchableInherited.
        /// </summary>
        long IsContentSearchableInheritedFrom { get; set; }
        bool IsContentSearchableInherited { get; set; }
        bool IscontentSearchable { get; set; }
        int DisplaySettings { get; set; }
        long DisplaySettingsInheritedFrom { get; set; }
        bool IsDisplaySettingsInherited { get; set; }
    }
}
