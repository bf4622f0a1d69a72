/*
 * Fills a folder tree node that the caller passes in from a folder record, copying its settings
 * field by field. Ids and enumerated values are turned into strings, and a few display flags are
 * forced on. The same node is changed in place and returned, so no new node is created here.
 */
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.Linq;
    using Jallavik.Cms;

    /// <summary>
    /// Class that will convert a <see cref="FolderData"/> into a IFolderTreeNode
    /// </summary>
    public static class FolderDataAdapter
    {
        ///<summary>
        ///  Converts a folderData into an IFolderTreeNode
        ///</summary>
        ///<param name="targetNode"> conversion target type </param>
        ///<param name="folderData"> conversion source type </param>
        ///<returns>  new instance of conversion target type built from 'folder data' </returns>
        public static IFolderTreeNode Convert(IFolderTreeNode targetNode, FolderData folderData)
        {
            targetNode.AliasRequired = folderData.AliasRequired;
            targetNode.ApprovalMethod = folderData.ApprovalMethod;
            // The node stores type-like values as text, so ApprovalType, Id, ParentId and Type all
            // go through ToString.
            targetNode.ApprovalType = folderData.ApprovalType.ToString();
            // Set to true whatever HasChildren says, so every folder node is treated as able to
            // expand.
            targetNode.CanHaveChildren = true;
            // True only when the folder reports children but none came with it. For example,
            // HasChildren true with ChildFolders null or of length 0 gives true. HasChildren true
            // with 3 child folders present gives false, and HasChildren false always gives false.
            targetNode.ChildrenNotLoaded = folderData.HasChildren && ((folderData.ChildFolders == null) || (folderData.ChildFolders.Length == 0));
            targetNode.Description = folderData.Description;
            targetNode.DisplaySettings = folderData.DisplaySettings;
            targetNode.DisplaySettingsInheritedFrom = folderData.DisplaySettingsInheritedFrom;
            targetNode.DomainProduction = folderData.DomainProduction;
            targetNode.DomainStaging = folderData.DomainStaging;
            // Enabled and Visible are always forced to true, apart from the folder's IsHidden
            // value, which is copied separately.
            targetNode.Enabled = true;
            targetNode.FlagInheritedFrom = folderData.FlagInheritedFrom;
            targetNode.FolderType = folderData.FolderType;
            targetNode.HasChildren = folderData.HasChildren;
            targetNode.Id = folderData.Id.ToString();
            targetNode.Inherited = folderData.Inherited;
            targetNode.InheritedFrom = folderData.InheritedFrom;
            targetNode.IsAliasInherited = folderData.IsAliasInherited;
            targetNode.IsCategoryRequired = folderData.IsCategoryRequired;
            targetNode.IsCommunityFolder = folderData.IsCommunityFolder;
            targetNode.IscontentSearchable = folderData.IscontentSearchable;
            targetNode.IsContentSearchableInherited =  folderData.IsContentSearchableInherited;
            targetNode.IsContentSearchableInheritedFrom =  folderData.IsContentSearchableInheritedFrom;
            targetNode.IsDisplaySettingsInherited = folderData.IsDisplaySettingsInherited;
            targetNode.IsDomainFolder = folderData.IsDomainFolder;
            targetNode.IsFlagInherited = folderData.IsFlagInherited;
            targetNode.IsHidden = folderData.IsHidden;
            targetNode.IsPermissionsInherited = folderData.IsPermissionsInherited;
            targetNode.IsSitemapInherited = folderData.IsSitemapInherited;
            targetNode.IsTaxonomyInherited = folderData.IsTaxonomyInherited;
            targetNode.IsXmlInherited = folderData.IsXmlInherited;
            // The folder holds this as a number, while the node holds a flag: zero maps to false
            // and any other value to true.
            targetNode.MetaInherited = folderData.MetaInherited != 0;
            targetNode.MetaInheritedFrom = folderData.MetaInheritedFrom;
            targetNode.NameWithPath = folderData.NameWithPath;
            targetNode.ParentId = folderData.ParentId.ToString();
            targetNode.PrivateContent = folderData.PrivateContent;
            targetNode.PublishPdfActive = folderData.PublishPdfActive;
            targetNode.StyleSheet = folderData.StyleSheet;
            targetNode.StyleSheetInherited = folderData.StyleSheetInherited;
            targetNode.TemplateFileName = folderData.TemplateFileName;
            targetNode.TemplateId = folderData.TemplateId;
            targetNode.TemplateInherited = folderData.TemplateInherited;
            targetNode.TemplateInheritedFrom = folderData.TemplateInheritedFrom;
            // The node's display text is the folder's plain Name; the full path is kept in
            // NameWithPath.
            targetNode.Text = folderData.Name;
            targetNode.TotalContent = folderData.TotalContent;
            targetNode.Type = folderData.Type.ToString();
            targetNode.Visible = true;
            targetNode.XmlInheritedFrom = folderData.XmlInheritedFrom;
            // This is the same instance that was passed in, so a caller holding that reference
            // already sees every change.
            return targetNode;
        }
    }
}
