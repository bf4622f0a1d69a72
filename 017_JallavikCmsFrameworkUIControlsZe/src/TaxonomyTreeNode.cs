namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using System;
    using System.ComponentModel;
    using System.Runtime.Serialization;
    using System.Web.UI;

    /// <summary>Taxonomy tree node object.</summary>
    [ToolboxItem(false)]
    [ParseChildren(ChildrenAsProperties = true)]
    [DataContract]
    [Serializable]
    public class TaxonomyTreeNode : TreeNode,
                                    Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode
    {
        /// <summary>
        /// Initializes a new instance of the TaxonomyTreeNode class.
        /// </summary>
        public TaxonomyTreeNode()
            : base()
        {
            // The dates are set after the base constructor, so a new node starts with UTC minimum
            // dates rather than default(DateTime), which has Kind Unspecified.
            this.InitializeDateValues();
        }

        /// <summary>
        /// Initializes a new instance of the TaxonomyTreeNode class.
        /// </summary>
        /// <param name="source">The <see cref="Jallavik.Cms.Framework.UI.Tree.ITreeNode"/> which is used to populate the object.</param>
        public TaxonomyTreeNode(Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
            : base(source)
        {
            // This runs after base(source), so any of these five dates filled in during base
            // construction is overwritten with the defaults. Copy the dates through Clone
            // afterwards if they must come from the source.
            this.InitializeDateValues();
        }

        /// <summary>Gets or sets the Taxonomy's Id.</summary>
        [DataMember]
        public long TaxonomyId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.IdPath</summary>
        [DataMember]
        public string IdPath { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Name</summary>
        [DataMember]
        public string Name { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Image</summary>
        [DataMember]
        public string Image { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.CategoryUrl</summary>
        [DataMember]
        public string CategoryUrl { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TaxonomyType</summary>
        [DataMember]
        public string TaxonomyType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.LanguageId</summary>
        [DataMember]
        public int LanguageId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.LanguageName</summary>
        [DataMember]
        public string LanguageName { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Description</summary>
        [DataMember]
        public string Description { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TaxonomyPath</summary>
        [DataMember]
        public string TaxonomyPath { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.CreateDate</summary>
        [DataMember]
        public System.DateTime CreateDate { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ItemCount</summary>
        [DataMember]
        public int ItemCount { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TemplateId</summary>
        [DataMember]
        public long TemplateId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TemplateName</summary>
        [DataMember]
        public string TemplateName { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TemplateInherited</summary>
        [DataMember]
        public bool TemplateInherited { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TemplateInheritedFrom</summary>
        [DataMember]
        public long TemplateInheritedFrom { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.FolderId</summary>
        [DataMember]
        public long FolderId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ContentType</summary>
        [DataMember]
        public string ContentType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Status</summary>
        [DataMember]
        public string Status { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ContentSubType</summary>
        [DataMember]
        public string ContentSubType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.TaxonomyLanguageId</summary>
        [DataMember]
        public int TaxonomyLanguageId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ItemId</summary>
        [DataMember]
        public long ItemId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ItemLanguageId</summary>
        [DataMember]
        public int ItemLanguageId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ItemType</summary>
        [DataMember]
        public string ItemType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.AddedByUserId</summary>
        [DataMember]
        public long AddedByUserId { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Title</summary>
        [DataMember]
        public string Title { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Teaser</summary>
        [DataMember]
        public string Teaser { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.QuickLink</summary>
        [DataMember]
        public string QuickLink { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.AssetInfo</summary>
        [DataMember]
        public string AssetInfo { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.EditorLastName</summary>
        [DataMember]
        public string EditorLastName { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.FirstName</summary>
        [DataMember]
        public string FirstName { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.Thumbnail</summary>
        [DataMember]
        public string Thumbnail { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.ObjectType</summary>
        [DataMember]
        public int ObjectType { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.FilePath</summary>
        [DataMember]
        public string FilePath { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.DateModified</summary>
        [DataMember]
        public System.DateTime DateModified { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.DateCreated</summary>
        [DataMember]
        public System.DateTime DateCreated { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.GoLiveDate</summary>
        [DataMember]
        public System.DateTime GoLiveDate { get; set; }

        /// <summary><see cref="Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode"/>.EndDate</summary>
        [DataMember]
        public System.DateTime EndDate { get; set; }

        /// <summary>Creates a deep copy of this object.</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> or <see langword="this"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        public override Jallavik.Cms.Framework.UI.Tree.ITreeNode Clone(Jallavik.Cms.Framework.UI.Tree.ITreeNode target = null,
                                                                      Jallavik.Cms.Framework.UI.Tree.ITreeNode source = null)
        {
            // Without a target, the result is always a TaxonomyTreeNode. Its constructor sets the
            // UTC date defaults before copying, so every date field ends up with the source's
            // value.
            target = target ?? new TaxonomyTreeNode();
            // Passing only a source copies that source into a new TaxonomyTreeNode. Passing
            // nothing copies this node.
            source = source ?? this;
            // base.Clone receives non-null arguments and does the copying.
            return base.Clone(target: target, source: source);
        }

        /// <summary>Taxonomy tree node object</summary>
        /// <param name="target">If provided, the target will be the subject for population (using <paramref name="source"/> as the template).</param>
        /// <param name="source">If provided, source will be used as the template for population.</param>
        /// <returns>A deep copy of the object.</returns>
        protected override Jallavik.Cms.Framework.UI.Tree.ITreeNode CloneTypeSpecificValues(Jallavik.Cms.Framework.UI.Tree.ITreeNode target,
                                                                                           Jallavik.Cms.Framework.UI.Tree.ITreeNode source)
        {
            // Both casts may be null. When either side is not an ITaxonomyTreeNode, nothing below
            // runs and the target's taxonomy fields stay unchanged.
            Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode copy = target as Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode;
            Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode tree = source as Jallavik.Cms.Framework.UI.Tree.ITaxonomyTreeNode;
            if (copy != null && tree != null)
            {
                // This list must cover every ITaxonomyTreeNode member. A property that is
                // serialized but missing here is lost on clone.
                copy.TaxonomyId = tree.TaxonomyId;
                copy.IdPath = tree.IdPath;
                copy.Name = tree.Name;
                copy.Image = tree.Image;
                copy.CategoryUrl = tree.CategoryUrl;
                // Visible, Level and Path are inherited members, not declared on this class. They
                // are copied here only because the interface exposes them.
                copy.Visible = tree.Visible;
                copy.TaxonomyType = tree.TaxonomyType;
                copy.LanguageId = tree.LanguageId;
                copy.LanguageName = tree.LanguageName;
                copy.Description = tree.Description;
                copy.Level = tree.Level;
                copy.Path = tree.Path;
                copy.TaxonomyPath = tree.TaxonomyPath;
                // DateTime is a value type, so each date is copied with its Kind. A UTC source
                // date stays UTC on the target.
                copy.CreateDate = tree.CreateDate;
                copy.ItemCount = tree.ItemCount;
                copy.TemplateId = tree.TemplateId;
                copy.TemplateName = tree.TemplateName;
                copy.TemplateInherited = tree.TemplateInherited;
                copy.TemplateInheritedFrom = tree.TemplateInheritedFrom;
                copy.FolderId = tree.FolderId;
                copy.ContentType = tree.ContentType;
                copy.Status = tree.Status;
                copy.ContentSubType = tree.ContentSubType;
                copy.TaxonomyLanguageId = tree.TaxonomyLanguageId;
                copy.ItemId = tree.ItemId;
                copy.ItemLanguageId = tree.ItemLanguageId;
                copy.ItemType = tree.ItemType;
                copy.AddedByUserId = tree.AddedByUserId;
                copy.Title = tree.Title;
                copy.Teaser = tree.Teaser;
                copy.QuickLink = tree.QuickLink;
                copy.AssetInfo = tree.AssetInfo;
                copy.EditorLastName = tree.EditorLastName;
                copy.FirstName = tree.FirstName;
                copy.Thumbnail = tree.Thumbnail;
                copy.ObjectType = tree.ObjectType;
                copy.FilePath = tree.FilePath;
                copy.DateModified = tree.DateModified;
                copy.DateCreated = tree.DateCreated;
                copy.GoLiveDate = tree.GoLiveDate;
                copy.EndDate = tree.EndDate;

                // Returns the populated target instance itself.
                return copy;
            }

            /// If either target or source isn't there, just return the target in its original state
            return target;
        }

                /// <summary>
        /// Sets all of the MinValue properties into UTC
        /// </summary>
        private void InitializeDateValues()
        {
            // DateTime.MinValue has Kind Unspecified. SpecifyKind marks it as UTC without
            // shifting its value, so every server zone gets MinValue with Kind Utc.
            this.CreateDate = DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc);
            this.EndDate = DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc);
            this.GoLiveDate = DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc);
            this.DateCreated = DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc);
            this.DateModified = DateTime.SpecifyKind(DateTime.MinValue, DateTimeKind.Utc);
        }

    }
}
