/*
 * Exposes the fields of a FolderTreeNode as properties of a control that can be nested in page
 * markup, so a folder tree can be declared rather than built in code. No value is stored on the
 * item itself. Each getter and setter casts InnerNode, which the base constructor creates as a
 * FolderTreeNode, and forwards the call to it. Data binding in the base class adds that same
 * InnerNode to the parent's Items, so anything set here is what the tree sees.
 */
using System;
using System.ComponentModel;
using System.Web.UI;
using Jallavik.Cms.Framework.UI.Tree;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// An item within the TreeView containing file and folder information.
    /// </summary>
    [
        EditorBrowsable(EditorBrowsableState.Never),
        ToolboxItem(false),
        ParseChildren(typeof(FolderTreeItem))
    ]
    [Serializable]
    public class FolderTreeItem : DeclarativeTreeItem<FolderTreeItem, FolderTreeNode>, IFolderTreeNode
    {
        #region Constructors

        /// <summary>
        /// The public constructor for the FolderTreeItem.
        /// </summary>
        public FolderTreeItem()
        {
        }

        #endregion Constructors

        #region Public Properties

        /// <summary>
        /// Every accessor in this class repeats its own cast instead of caching it, so a
        /// replacement of InnerNode is seen on the next call. If the replacement is not a
        /// FolderTreeNode, the cast gives null and the access throws.
        /// </summary>
        public long TemplateId
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.TemplateId;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.TemplateId = value;
            }
        }

        /// <summary>
        /// Passed through unchanged, with no path joining or trimming here, so the value read back
        /// is exactly what the node holds.
        /// </summary>
        public string NameWithPath
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.NameWithPath;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.NameWithPath = value;
            }
        }

        /// <summary>
        /// A null assigned here is stored as null on the node; the item adds no default.
        /// </summary>
        public string Description
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.Description;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.Description = value;
            }
        }

        /// <summary>
        /// Inherited and the flags below are independent stores on the node. Setting one does not
        /// change any related *InheritedFrom value in this class.
        /// </summary>
        public bool Inherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.Inherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.Inherited = value;
            }
        }

        /// <summary>
        /// When written as a markup attribute, a boolean like this is converted from text before
        /// the setter runs, so the setter only ever receives true or false.
        /// </summary>
        public bool IsPermissionsInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsPermissionsInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsPermissionsInherited = value;
            }
        }

        /// <summary>
        /// Read and written on the inner node only. It does not touch the item control's own
        /// Visible, which the base class checks separately during data binding.
        /// </summary>
        public bool IsHidden
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsHidden;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsHidden = value;
            }
        }

        /// <summary>
        /// A long passed through without range checks; a negative value is stored as given.
        /// </summary>
        public long InheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.InheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.InheritedFrom = value;
            }
        }

        /// <summary>
        /// Forwarded like the others; this item applies no rule of its own based on the flag.
        /// </summary>
        public bool PrivateContent
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.PrivateContent;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.PrivateContent = value;
            }
        }

        /// <summary>
        /// Paired with XmlInheritedFrom below by name only. Each is set on its own, so markup must
        /// supply both if both matter.
        /// </summary>
        public bool IsXmlInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsXmlInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsXmlInherited = value;
            }
        }

        /// <summary>
        /// Stored as a long on the node, with no check against IsXmlInherited.
        /// </summary>
        public long XmlInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.XmlInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.XmlInheritedFrom = value;
            }
        }

        /// <summary>
        /// Any string, including null, is handed to the node without change.
        /// </summary>
        public string StyleSheet
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.StyleSheet;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.StyleSheet = value;
            }
        }

        /// <summary>
        /// No file lookup happens here; the name is only forwarded to the node.
        /// </summary>
        public string TemplateFileName
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.TemplateFileName;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.TemplateFileName = value;
            }
        }

        /// <summary>
        /// Like TemplateInherited below, this flag is not derived from other values. It reads back
        /// whatever was last assigned on the node.
        /// </summary>
        public bool StyleSheetInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.StyleSheetInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.StyleSheetInherited = value;
            }
        }

        /// <summary>
        /// Set independently of TemplateInheritedFrom; the item does not keep the two in step.
        /// </summary>
        public bool TemplateInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.TemplateInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.TemplateInherited = value;
            }
        }

        /// <summary>
        /// A long forwarded to the node and read back unchanged.
        /// </summary>
        public long TemplateInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.TemplateInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.TemplateInheritedFrom = value;
            }
        }

        /// <summary>
        /// An int that this class does not interpret. Any value, including zero or a negative
        /// number, is forwarded.
        /// </summary>
        public int ApprovalMethod
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.ApprovalMethod;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.ApprovalMethod = value;
            }
        }

        /// <summary>
        /// Held separately from ApprovalMethod; changing one leaves the other as it was.
        /// </summary>
        public string ApprovalType
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.ApprovalType;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.ApprovalType = value;
            }
        }

        /// <summary>
        /// Forwarded as a long; nothing here links it to MetaInherited.
        /// </summary>
        public long MetaInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.MetaInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.MetaInheritedFrom = value;
            }
        }

        /// <summary>
        /// Read straight from the node each time, so changes made through the node directly are
        /// visible here too.
        /// </summary>
        public bool MetaInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.MetaInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.MetaInherited = value;
            }
        }

        /// <summary>
        /// A plain flag on the node; setting it triggers no work in this control.
        /// </summary>
        public bool PublishPdfActive
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.PublishPdfActive;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.PublishPdfActive = value;
            }
        }

        /// <summary>
        /// An int count stored as given. The item neither computes it nor checks it against the
        /// child Items.
        /// </summary>
        public int TotalContent
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.TotalContent;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.TotalContent = value;
            }
        }

        /// <summary>
        /// Related to the two domain strings below only by name. Setting the flag does not clear or
        /// require them.
        /// </summary>
        public bool IsDomainFolder
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsDomainFolder;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsDomainFolder = value;
            }
        }

        /// <summary>
        /// Forwarded string; null and any text are accepted.
        /// </summary>
        public string DomainStaging
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.DomainStaging;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.DomainStaging = value;
            }
        }

        /// <summary>
        /// Same pass-through as DomainStaging, stored in a separate node property.
        /// </summary>
        public string DomainProduction
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.DomainProduction;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.DomainProduction = value;
            }
        }

        /// <summary>
        /// An int forwarded to the node; the item maps it to nothing.
        /// </summary>
        public int FolderType
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.FolderType;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.FolderType = value;
            }
        }

        /// <summary>
        /// Boolean pass-through with no side effect on other properties.
        /// </summary>
        public bool IsSitemapInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsSitemapInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsSitemapInherited = value;
            }
        }

        /// <summary>
        /// Forwarded flag; no child or permission changes follow from it here.
        /// </summary>
        public bool IsCommunityFolder
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsCommunityFolder;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsCommunityFolder = value;
            }
        }

        /// <summary>
        /// Boolean pass-through to the node.
        /// </summary>
        public bool IsTaxonomyInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsTaxonomyInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsTaxonomyInherited = value;
            }
        }

        /// <summary>
        /// Independent of AliasRequired; each is forwarded by its own accessor pair.
        /// </summary>
        public bool IsAliasInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsAliasInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsAliasInherited = value;
            }
        }

        /// <summary>
        /// Forwarded flag; this control neither checks nor demands any alias.
        /// </summary>
        public bool AliasRequired
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.AliasRequired;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.AliasRequired = value;
            }
        }

        /// <summary>
        /// A long forwarded to the node, separate from IsFlagInherited.
        /// </summary>
        public long FlagInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.FlagInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.FlagInheritedFrom = value;
            }
        }

        /// <summary>
        /// Boolean pass-through, read fresh from InnerNode on each get.
        /// </summary>
        public bool IsFlagInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsFlagInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsFlagInherited = value;
            }
        }

        /// <summary>
        /// Forwarded only; this control enforces no category at bind time.
        /// </summary>
        public bool IsCategoryRequired
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsCategoryRequired;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsCategoryRequired = value;
            }
        }

        /// <summary>
        /// Carries a long, like the other *InheritedFrom properties, and is forwarded unchanged.
        /// </summary>
        public long IsContentSearchableInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsContentSearchableInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsContentSearchableInheritedFrom = value;
            }
        }

        /// <summary>
        /// Separate from IsContentSearchableInheritedFrom and from IscontentSearchable below; the
        /// three are set one by one.
        /// </summary>
        public bool IsContentSearchableInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsContentSearchableInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsContentSearchableInherited = value;
            }
        }

        /// <summary>
        /// Boolean pass-through under this exact name, which the node must also use because the
        /// accessors call it directly.
        /// </summary>
        public bool IscontentSearchable
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IscontentSearchable;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IscontentSearchable = value;
            }
        }

        /// <summary>
        /// An int stored as given; no bit or range handling is done here.
        /// </summary>
        public int DisplaySettings
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.DisplaySettings;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.DisplaySettings = value;
            }
        }

        /// <summary>
        /// A long forwarded to the node, with no link to IsDisplaySettingsInherited.
        /// </summary>
        public long DisplaySettingsInheritedFrom
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.DisplaySettingsInheritedFrom;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.DisplaySettingsInheritedFrom = value;
            }
        }

        /// <summary>
        /// Last property of the set. Like all the others, it fails with a null reference if
        /// InnerNode is not a FolderTreeNode.
        /// </summary>
        public bool IsDisplaySettingsInherited
        {
            get
            {
                var node = this.InnerNode as FolderTreeNode;
                return node.IsDisplaySettingsInherited;
            }
            set
            {
                var node = this.InnerNode as FolderTreeNode;
                node.IsDisplaySettingsInherited = value;
            }
        }
        #endregion Public Properties
    }
}
