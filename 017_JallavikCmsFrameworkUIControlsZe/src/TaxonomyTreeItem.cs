/*
 * Exposes taxonomy data on a declarative tree item by forwarding every property to the inner node
 * held by the DeclarativeTreeItem base, cast to TaxonomyTreeNode. The item keeps no values of its
 * own: each getter reads from InnerNode and each setter writes to it, so whatever markup or
 * code-behind sets here lands on that node. The constructor marks the inner node visible when it
 * is a TaxonomyTreeNode. ParseChildren with typeof(TaxonomyTreeItem) makes nested markup elements
 * parse as further TaxonomyTreeItem controls, and EditorBrowsable Never hides the type from
 * IntelliSense.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;

    /// <summary>
    /// A taxonomy tree item to be used on code behind pages, implementing <see cref="Jallavik.Cms.Framework.UI.Tree.ITreeItem"/>
    /// </summary>
    [ToolboxItem(false)]
    [ParseChildren(typeof(TaxonomyTreeItem))]
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Serializable]
    public class TaxonomyTreeItem : DeclarativeTreeItem<TaxonomyTreeItem, TaxonomyTreeNode>,
                                 Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the TaxonomyTreeItem class.
        /// </summary>
        public TaxonomyTreeItem()
        {
            // The is check guards the cast, so if InnerNode is null or of another type the
            // constructor sets nothing. When it is a TaxonomyTreeNode, Visible starts as true, and
            // a new item stays visible unless markup or code later sets Visible to false.
            if (this.InnerNode is TaxonomyTreeNode)
            {
                (this.InnerNode as TaxonomyTreeNode).Visible = true;
            }
        }

        #region ITaxonomyTreeNode Properties

        /// <summary>Gets or sets the Taxonomy's Id.</summary>
        public long TaxonomyId
        {
            // Each getter repeats the as cast and reads through it. This works only while
            // InnerNode is a TaxonomyTreeNode; otherwise the cast yields null and the member
            // access throws NullReferenceException.
            get
            {
                // Nothing is cached on the item: after TaxonomyId is set to 42 in markup, the
                // setter stores 42 on the node, and this line reads 42 back from there.
                return (this.InnerNode as TaxonomyTreeNode).TaxonomyId;
            }
            // Setters write straight into the inner node with no validation. A value set here is
            // at once what the node holds and what any later read of the node or the item returns.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TaxonomyId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.IdPath</summary>
        public string IdPath
        {
            // IdPath is read from the node, where it stays null until set, because the string
            // auto-property on TaxonomyTreeNode has no initializer.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).IdPath;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).IdPath = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Name</summary>
        public string Name
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Name;
            }
            // Name is stored on the node exactly as given, including null or an empty string.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Name = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Image</summary>
        public string Image
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Image;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Image = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.CategoryUrl</summary>
        public string CategoryUrl
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).CategoryUrl;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).CategoryUrl = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Visible</summary>
        public bool Visible
        {
            // Returns the node's Visible flag, which the constructor set to true if InnerNode was
            // a TaxonomyTreeNode at construction.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Visible;
            }
            // Writing false here changes the inner node's own Visible flag, since the value is
            // passed through and not kept on the item.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Visible = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TaxonomyType</summary>
        public string TaxonomyType
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TaxonomyType;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TaxonomyType = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.LanguageId</summary>
        public int LanguageId
        {
            // LanguageId reads an int that stays 0 on the node until something sets it.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).LanguageId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).LanguageId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.LanguageName</summary>
        public string LanguageName
        {
            // LanguageName, like the other string members, comes back null from a new node until
            // assigned.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).LanguageName;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).LanguageName = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Description</summary>
        public string Description
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Description;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Description = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Level</summary>
        public int Level
        {
            // Level, Path and Visible are not declared in TaxonomyTreeNode's own property list, so
            // these accessors reach members that node inherits from its base.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Level;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Level = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Path</summary>
        public string Path
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Path;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Path = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TaxonomyPath</summary>
        public string TaxonomyPath
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TaxonomyPath;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TaxonomyPath = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.CreateDate</summary>
        public System.DateTime CreateDate
        {
            // CreateDate starts as DateTime.MinValue with Kind Utc, set by both TaxonomyTreeNode
            // constructors. An item whose date was never set therefore returns that UTC MinValue.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).CreateDate;
            }
            // The setter stores the DateTime as passed, Kind included; a Local or Unspecified
            // value is not converted to UTC.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).CreateDate = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ItemCount</summary>
        public int ItemCount
        {
            // ItemCount is read as stored on the node; nothing in this class counts items.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ItemCount;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ItemCount = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TemplateId</summary>
        public long TemplateId
        {
            // TemplateId, like the other long ids forwarded here, reads 0 from a new node until
            // set.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TemplateId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TemplateId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TemplateName</summary>
        public string TemplateName
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TemplateName;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TemplateName = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TemplateInherited</summary>
        public bool TemplateInherited
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TemplateInherited;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TemplateInherited = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TemplateInheritedFrom</summary>
        public long TemplateInheritedFrom
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TemplateInheritedFrom;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TemplateInheritedFrom = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.FolderId</summary>
        public long FolderId
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).FolderId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).FolderId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ContentType</summary>
        public string ContentType
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ContentType;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ContentType = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Status</summary>
        public string Status
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Status;
            }
            // Status is written through as a plain string; no set of allowed values is enforced
            // here.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Status = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ContentSubType</summary>
        public string ContentSubType
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ContentSubType;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ContentSubType = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.TaxonomyLanguageId</summary>
        public int TaxonomyLanguageId
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).TaxonomyLanguageId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).TaxonomyLanguageId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ItemId</summary>
        public long ItemId
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ItemId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ItemId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ItemLanguageId</summary>
        public int ItemLanguageId
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ItemLanguageId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ItemLanguageId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ItemType</summary>
        public string ItemType
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ItemType;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ItemType = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.AddedByUserId</summary>
        public long AddedByUserId
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).AddedByUserId;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).AddedByUserId = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Title</summary>
        public string Title
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Title;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Title = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Teaser</summary>
        public string Teaser
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Teaser;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Teaser = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.QuickLink</summary>
        public string QuickLink
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).QuickLink;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).QuickLink = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.AssetInfo</summary>
        public string AssetInfo
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).AssetInfo;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).AssetInfo = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.EditorLastName</summary>
        public string EditorLastName
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).EditorLastName;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).EditorLastName = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.FirstName</summary>
        public string FirstName
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).FirstName;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).FirstName = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.Thumbnail</summary>
        public string Thumbnail
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).Thumbnail;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).Thumbnail = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.ObjectType</summary>
        public int ObjectType
        {
            // ObjectType is an int passed through unchanged, with no mapping to any type in this
            // class.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).ObjectType;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).ObjectType = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.FilePath</summary>
        public string FilePath
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).FilePath;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).FilePath = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.DateModified</summary>
        public System.DateTime DateModified
        {
            // DateModified, DateCreated, GoLiveDate and EndDate also start as MinValue with Kind
            // Utc on the node. A comparison with DateTime.MinValue still finds them equal, because
            // DateTime equality compares ticks and ignores Kind.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).DateModified;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).DateModified = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.DateCreated</summary>
        public System.DateTime DateCreated
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).DateCreated;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).DateCreated = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.GoLiveDate</summary>
        public System.DateTime GoLiveDate
        {
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).GoLiveDate;
            }
            set
            {
                (this.InnerNode as TaxonomyTreeNode).GoLiveDate = value;
            }
        }

        /// <summary><see cref="Jallavik.Cms.Common.TaxonomyBaseData"/>.EndDate</summary>
        public System.DateTime EndDate
        {
            // EndDate is read as stored; neither it nor GoLiveDate is checked against the other,
            // so any order is returned as set.
            get
            {
                return (this.InnerNode as TaxonomyTreeNode).EndDate;
            }
            // Like the other setters, this needs InnerNode to be a TaxonomyTreeNode. With any
            // other inner node the write throws NullReferenceException before anything is stored.
            set
            {
                (this.InnerNode as TaxonomyTreeNode).EndDate = value;
            }
        }
        #endregion
    }
}
