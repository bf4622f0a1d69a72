/*
 * Carries the settings of one content folder as a tree node: 39 public auto-properties, each
 * marked DataMember so DataContract serialization includes it, plus Serializable for binary
 * serialization, on top of the shared TreeNode base. ToolboxItem(false) keeps the class out of the
 * designer toolbox, and ParseChildren with ChildrenAsProperties lets markup set properties through
 * nested elements. Clone fills in a default target and source before handing both to the base
 * Clone. The CloneTypeSpecificValues override copies the folder-only properties from one
 * IFolderTreeNode to another. The two constructors only forward to the base constructors and set
 * none of the folder properties.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using System.Web.UI;

    /// <summary>Folder tree node object.</summary>
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    [DataContract]
    [Serializable]
    public class FolderTreeNode : TreeNode,
                                  Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the FolderTreeNode class.
        /// </summary>
        public FolderTreeNode()
            : base()
        { }

        /// <summary>
        /// Initializes a new instance of the FolderTreeNode class.
        /// </summary>
        /// <param name="source">The <see cref="Jallavik.Cms.Framework.UI.Tree.ITreeNode"/> which is used to populate the object.</param>
        public FolderTreeNode(Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
            : base(source)
        { }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.TemplateId</summary>
        [DataMember]
        public long TemplateId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.NameWithPath</summary>
        [DataMember]
        public string NameWithPath { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.Description</summary>
        [DataMember]
        public string Description { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.Inherited</summary>
        [DataMember]
        public bool Inherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsPermissionsInherited</summary>
        [DataMember]
        public bool IsPermissionsInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsHidden</summary>
        [DataMember]
        public bool IsHidden { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.InheritedFrom</summary>
        [DataMember]
        public long InheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.PrivateContent</summary>
        [DataMember]
        public bool PrivateContent { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsXmlInherited</summary>
        [DataMember]
        public bool IsXmlInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.XmlInheritedFrom</summary>
        [DataMember]
        public long XmlInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.StyleSheet</summary>
        [DataMember]
        public string StyleSheet { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.TemplateFileName</summary>
        [DataMember]
        public string TemplateFileName { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.StyleSheetInherited</summary>
        [DataMember]
        public bool StyleSheetInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.TemplateInherited</summary>
        [DataMember]
        public bool TemplateInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.TemplateInheritedFrom</summary>
        [DataMember]
        public long TemplateInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.ApprovalMethod</summary>
        [DataMember]
        public int ApprovalMethod { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.ApprovalType</summary>
        [DataMember]
        public string ApprovalType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.MetaInheritedFrom</summary>
        [DataMember]
        public long MetaInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.MetaInherited</summary>
        [DataMember]
        public bool MetaInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.PublishPdfActive</summary>
        [DataMember]
        public bool PublishPdfActive { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.TotalContent</summary>
        [DataMember]
        public int TotalContent { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsDomainFolder</summary>
        [DataMember]
        public bool IsDomainFolder { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.DomainStaging</summary>
        [DataMember]
        public string DomainStaging { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.DomainProduction</summary>
        [DataMember]
        public string DomainProduction { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.FolderType</summary>
        [DataMember]
        public int FolderType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsSitemapInherited</summary>
        [DataMember]
        public bool IsSitemapInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsCommunityFolder</summary>
        [DataMember]
        public bool IsCommunityFolder { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsTaxonomyInherited</summary>
        [DataMember]
        public bool IsTaxonomyInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsAliasInherited</summary>
        [DataMember]
        public bool IsAliasInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.AliasRequired</summary>
        [DataMember]
        public bool AliasRequired { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.FlagInheritedFrom</summary>
        [DataMember]
        public long FlagInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsFlagInherited</summary>
        [DataMember]
        public bool IsFlagInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsCategoryRequired</summary>
        [DataMember]
        public bool IsCategoryRequired { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsContentSearchableInheritedFrom</summary>
        [DataMember]
        public long IsContentSearchableInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsContentSearchableInherited</summary>
        [DataMember]
        public bool IsContentSearchableInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IscontentSearchable</summary>
        [DataMember]
        public bool IscontentSearchable { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.DisplaySettings</summary>
        [DataMember]
        public int DisplaySettings { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.DisplaySettingsInheritedFrom</summary>
        [DataMember]
        public long DisplaySettingsInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode"/>.IsDisplaySettingsInherited</summary>
        [DataMember]
        public bool IsDisplaySettingsInherited { get; set; }

        /// <summary>Creates a deep copy of this object.</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> or <see langword="this"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        public override Jallavik.Cms.Framework.UI.Tree.ITreeNode Clone(Jallavik.Cms.Framework.UI.Tree.ITreeNode target = null,
                                                                      Jallavik.Cms.Framework.UI.Tree.ITreeNode source = null)
        {
            // With no target given, a new FolderTreeNode is created so the clone keeps the folder
            // type. A target supplied by the caller is used as is, whatever its ITreeNode type; if
            // it does not implement IFolderTreeNode, CloneTypeSpecificValues below leaves it
            // without folder values.
            target = target ?? new FolderTreeNode();
            // Defaulting source to this makes a call with no arguments copy this node. Supplying
            // another source lets this instance act only as the copier, filling target from a
            // different node.
            source = source ?? this;
            // Named arguments hand the filled-in pair to the base Clone, and its return value is
            // passed back unchanged. Because of the two defaults above, the base never receives a
            // null target or source from this path.
            return base.Clone(target: target, source: source);
        }

        /// <summary>Folder tree node object</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        protected override Jallavik.Cms.Framework.UI.Tree.ITreeNode CloneTypeSpecificValues(Jallavik.Cms.Framework.UI.Tree.ITreeNode target,
                                                                                           Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
        {
            // The as cast yields null instead of throwing when target does not implement
            // IFolderTreeNode, for example a ContextMenuTreeNode or a null target. That turns a
            // type mismatch into a no-op rather than an exception.
            Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode copy = target as Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode;
            // The same applies to source. Values are read through the interface, so any
            // IFolderTreeNode implementation can serve as the template, not only FolderTreeNode.
            Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode tree = source as Jallavik.Cms.Framework.UI.Tree.IFolderTreeNode;
            // Both sides must implement the folder interface; if only one does, nothing is copied
            // and target falls through unchanged. For example, a FolderTreeNode source with a
            // MenuTreeNode target returns the MenuTreeNode still holding its own values.
            if (copy != null && tree != null)
            {
                // Each assignment copies one member through the interface. A property added to
                // IFolderTreeNode and to this class is not carried by this method until a line for
                // it is added here, because the DataMember attribute plays no part in this copy.
                copy.TemplateId = tree.TemplateId;
                // Strings such as NameWithPath and Description are copied by reference. That is
                // enough because .NET strings are immutable: either node can later be given a new
                // string without affecting the other.
                copy.NameWithPath = tree.NameWithPath;
                copy.Description = tree.Description;
                // The bool and long members are value types, so the clone gets its own copy.
                // Changing Inherited or InheritedFrom on one node later does not affect the other.
                copy.Inherited = tree.Inherited;
                copy.IsPermissionsInherited = tree.IsPermissionsInherited;
                copy.IsHidden = tree.IsHidden;
                copy.InheritedFrom = tree.InheritedFrom;
                copy.PrivateContent = tree.PrivateContent;
                copy.IsXmlInherited = tree.IsXmlInherited;
                copy.XmlInheritedFrom = tree.XmlInheritedFrom;
                copy.StyleSheet = tree.StyleSheet;
                copy.TemplateFileName = tree.TemplateFileName;
                copy.StyleSheetInherited = tree.StyleSheetInherited;
                copy.TemplateInherited = tree.TemplateInherited;
                copy.TemplateInheritedFrom = tree.TemplateInheritedFrom;
                // ApprovalMethod (int) and ApprovalType (string) are copied as stored, with no
                // lookup or conversion between them.
                copy.ApprovalMethod = tree.ApprovalMethod;
                copy.ApprovalType = tree.ApprovalType;
                copy.MetaInheritedFrom = tree.MetaInheritedFrom;
                copy.MetaInherited = tree.MetaInherited;
                copy.PublishPdfActive = tree.PublishPdfActive;
                // TotalContent is copied as the stored number, not recounted, so the clone reports
                // whatever count the source held at copy time.
                copy.TotalContent = tree.TotalContent;
                copy.IsDomainFolder = tree.IsDomainFolder;
                // DomainStaging and DomainProduction are copied whatever IsDomainFolder holds, so
                // the clone keeps all three exactly as they are in the source.
                copy.DomainStaging = tree.DomainStaging;
                copy.DomainProduction = tree.DomainProduction;
                copy.FolderType = tree.FolderType;
                copy.IsSitemapInherited = tree.IsSitemapInherited;
                copy.IsCommunityFolder = tree.IsCommunityFolder;
                copy.IsTaxonomyInherited = tree.IsTaxonomyInherited;
                copy.IsAliasInherited = tree.IsAliasInherited;
                copy.AliasRequired = tree.AliasRequired;
                copy.FlagInheritedFrom = tree.FlagInheritedFrom;
                copy.IsFlagInherited = tree.IsFlagInherited;
                copy.IsCategoryRequired = tree.IsCategoryRequired;
                // IsContentSearchableInheritedFrom is a long, unlike the bool
                // IsContentSearchableInherited on the next line, so the two cannot be swapped when
                // editing these assignments.
                copy.IsContentSearchableInheritedFrom = tree.IsContentSearchableInheritedFrom;
                copy.IsContentSearchableInherited = tree.IsContentSearchableInherited;
                // The lowercase c in IscontentSearchable is the member's actual name on both this
                // class and IFolderTreeNode. A rename must change both declarations and this line
                // together.
                copy.IscontentSearchable = tree.IscontentSearchable;
                copy.DisplaySettings = tree.DisplaySettings;
                copy.DisplaySettingsInheritedFrom = tree.DisplaySettingsInheritedFrom;
                copy.IsDisplaySettingsInherited = tree.IsDisplaySettingsInherited;

                // copy is the same object as target, only viewed through IFolderTreeNode. Callers
                // get back the instance they passed, or the one Clone created, now filled in.
                return copy;
            }

            /// If either target or source isn't there, just return the target in its original state
            return target;
        }
    }
}
