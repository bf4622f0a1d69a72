/*
 * Turns a taxonomy data graph into a flat list of tree nodes by visiting each category and, when
 * ShowTaxonomyItems is set, its items. Visit builds a node and adds it to the list before
 * recursing into children through Accept, so a category is listed ahead of its descendants. Shared
 * base state (ParentNode, Level, Rank) is saved and restored around each recursion. Children
 * beyond PageDepth are not visited, and their parent is marked ChildrenNotLoaded.
 */
using System;

using Jallavik.Cms.Common;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Framework.UI.Tree;

using TaxonomyData = Jallavik.Cms.TaxonomyData;
using TaxonomyDataPageNode = Jallavik.Cms.Framework.UI.Controls.ZenteTo.TaxonomyDataPageNode;
using TaxonomyItemData = Jallavik.Cms.TaxonomyItemData;
using TaxonomyTreeNode = Jallavik.Cms.Framework.UI.Controls.ZenteTo.TaxonomyTreeNode;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public class TaxonomyDataVisitor : CmsDataVisitorBase<TaxonomyTreeNode>, ITaxonomyDataVisitor
	{
		#region Public Members

		#region Constructors

		public TaxonomyDataVisitor()
		{
		}

		#endregion Constructors

		#region Properties

		/// <summary>
		/// Controls whether item nodes are emitted, and also feeds the ChildrenNotLoaded and
		/// HasChildren decisions.
		/// </summary>
		public bool ShowTaxonomyItems { get; set; }
		/// <summary>
		/// When false, every category node gets an ItemCount of zero instead of the source count.
		/// </summary>
		public bool ShowItemCounts { get; set; }

		#endregion Properties

		#region Methods

		#region Visit

		public void Visit(TaxonomyData taxonomyData)
		{
			var ekNode = this.MakeNode(taxonomyData);
			this.AddNodeToList(ekNode);
			this.HandleChildNodes(taxonomyData, ekNode);
		}

		public void Visit(TaxonomyItemData taxonomyItemData)
		{
			var node = this.MakeNode(taxonomyItemData);
			// MakeIdComposite receives the owning taxonomy's id as ParentId, which MakeNode set
			// from TaxonomyId. Item nodes have no children to handle.
			this.MakeIdComposite(node, node.ParentId);
			this.AddNodeToList(node);
		}

		#endregion Visit

		#endregion Methods

		#endregion Public Members

		#region Protected Members

		#region Protected Methods

		#region MakeNode

		protected ITaxonomyTreeNode MakeNode(TaxonomyItemData taxonomyItemData)
		{
			ITaxonomyTreeNode node = new TaxonomyTreeNode();
			node.Id = taxonomyItemData.Id.ToString();
			node.Visible = true;
			node.CanHaveChildren = false;
			node.ParentId = taxonomyItemData.TaxonomyId.ToString();
			// Item Text and Title are HTML-encoded, while category Text and Name below are copied
			// as they are.
			node.Text = EkFunctions.HtmlEncode(taxonomyItemData.TaxonomyItemTitle);
			node.Type = taxonomyItemData.ItemType.ToString();
			node.SubType = "TaxonomyItemData";
			node.TaxonomyId = taxonomyItemData.TaxonomyId;
			node.ContentType = taxonomyItemData.ContentType;
			node.ContentSubType = taxonomyItemData.ContentSubType.ToString();
			node.Status = taxonomyItemData.Status.ToString();
			node.TaxonomyLanguageId = taxonomyItemData.TaxonomyLanguageId;
			node.ItemId = taxonomyItemData.ItemId;
			node.ItemLanguageId = taxonomyItemData.ItemLanguageId;
			node.ItemType = taxonomyItemData.ItemType.ToString();
			node.AddedByUserId = taxonomyItemData.AddedByUserId;
			node.Title = Common.EkFunctions.HtmlEncode(taxonomyItemData.Title);
			node.Teaser = taxonomyItemData.Teaser;
			node.QuickLink = taxonomyItemData.QuickLink;
			// AssetInfo is optional; a null source leaves the node's AssetInfo null instead of
			// throwing.
			node.AssetInfo = taxonomyItemData.AssetInfo != null ? taxonomyItemData.AssetInfo.ToString() : null;
			node.EditorLastName = taxonomyItemData.EditorLastName;
			node.FirstName = taxonomyItemData.FirstName;
			node.Thumbnail = taxonomyItemData.Thumbnail;
			node.Image = taxonomyItemData.Image;
			node.ObjectType = taxonomyItemData.ObjectType;
			node.FilePath = taxonomyItemData.FilePath;
			node.FolderId = taxonomyItemData.FolderId;
			node.DateModified = taxonomyItemData.DateModified;
			node.DateCreated = taxonomyItemData.DateCreated;
			node.GoLiveDate = taxonomyItemData.GoLiveDate;
			node.EndDate = taxonomyItemData.EndDate;
			return this.MakeNodeHelper(node);
		}

		protected ITaxonomyTreeNode MakeNode(TaxonomyData taxonomyData)
		{
			ITaxonomyTreeNode node = new TaxonomyTreeNode();
			node.Id = taxonomyData.Id.ToString();
			node.CanHaveChildren = true;
			node.ParentId = taxonomyData.ParentId.ToString();
			node.Text = taxonomyData.Name;
			node.Name = taxonomyData.Name;
			node.Type = taxonomyData.TaxonomyType.ToString();
			node.SubType = "TaxonomyData";
			node.HasChildren = taxonomyData.HasChildren;
			// True only when the source claims children but supplied none to visit. For example,
			// HasChildren true with an empty Taxonomy and ShowTaxonomyItems false gives true.
			// ShowTaxonomyItems true with three TaxonomyItems gives false.
			node.ChildrenNotLoaded = node.HasChildren && ((taxonomyData.Taxonomy == null || taxonomyData.Taxonomy.Length == 0) && (!this.ShowTaxonomyItems || (this.ShowTaxonomyItems && (taxonomyData.TaxonomyItems == null || taxonomyData.TaxonomyItems.Length == 0))));
			node.TaxonomyId = taxonomyData.TaxonomyId;
			node.IdPath = taxonomyData.IdPath;
			node.Image = taxonomyData.Image;
			node.CategoryUrl = taxonomyData.CategoryUrl;
			node.Visible = taxonomyData.Visible;

			node.TaxonomyType = taxonomyData.TaxonomyType.ToString();
			node.LanguageId = taxonomyData.LanguageId;
			node.LanguageName = taxonomyData.LanguageName;
			node.Description = taxonomyData.Description;
			node.Level = taxonomyData.Level;
			node.TaxonomyPath = taxonomyData.TaxonomyPath;
			node.CreateDate = taxonomyData.CreateDate;
			node.ItemCount = this.ShowItemCounts ? taxonomyData.ItemCount : 0;
			node.TemplateId = taxonomyData.TemplateId;
			node.TemplateName = taxonomyData.TemplateName;
			node.TemplateInherited = taxonomyData.TemplateInherited;
			node.TemplateInheritedFrom = taxonomyData.TemplateInheritedFrom;
			node.FolderId = taxonomyData.FolderId;

			// When the source is a TaxonomyDataPageNode, the node is flagged More and given the
			// next page number; SetNodeAction later zeroes its ItemCount.
			var node2 = taxonomyData as TaxonomyDataPageNode;

			if (node2 != null)
			{
				node.More = true;
				node.NextPageNumber = node2.NextPageNumber;
			}

			return this.MakeNodeHelper(node);
		}

		protected ITaxonomyTreeNode MakeNodeHelper(ITaxonomyTreeNode node)
		{
			// Rank is pre-incremented, so each node gets the next number in visiting order; a Rank
			// starting at 0 gives the first node rank 1.
			node.Level = this.NodeLevel;
			node.Path = this.GetNodePath(node);
			node.Rank = ++this.Rank;
			node.RootId = this.GetRootId(node);
			return node;
		}

		#endregion MakeNode

		#region HandleChildNodes

		protected void HandleChildNodes(TaxonomyData taxonomyData, ITaxonomyTreeNode node)
		{
			if (taxonomyData != null)
			{
				if (
						(taxonomyData.Taxonomy != null && taxonomyData.Taxonomy.Length > 0) ||
						(this.ShowTaxonomyItems && taxonomyData.TaxonomyItems != null && taxonomyData.TaxonomyItems.Length > 0)
					)
				{
					// HasChildren is forced true whenever there are child arrays to walk, even if
					// the source flag was false.
					node.HasChildren = true;
					// ParentNode and Level are shared across recursive calls. They are saved here
					// and restored after the children, which keeps sibling subtrees at the right
					// depth.
					var nodePrev = this.ParentNode;
					this.ParentNode = node;
					this.Level++;
					// Children load when PageDepth is 0, when the new Level is within PageDepth,
					// or when IncludeNodeChildren allows it. With PageDepth 2, children that would
					// sit at Level 3 are skipped unless that override applies.
					if ((this.PageDepth == 0) || (this.PageDepth >= this.Level) || this.IncludeNodeChildren(node))
					{
						if (taxonomyData.Taxonomy != null)
						{
							foreach (TaxonomyData taxonomyDataChild in taxonomyData.Taxonomy)
							{
								taxonomyDataChild.Accept(this);
							}
						}
						if (this.ShowTaxonomyItems)
						{
							if (taxonomyData.TaxonomyItems != null)
							{
								foreach (TaxonomyItemData taxonomyItemData in taxonomyData.TaxonomyItems)
								{
									taxonomyItemData.Accept(this);
								}
							}
						}
					}
					else
					{
						// Skipped children are marked not loaded, and TreeUtility recomputes the
						// node's action string after the flag changes.
						node.ChildrenNotLoaded = true;
						TreeUtility.SetNodeActionString(node);
					}
					this.Level--;
					this.ParentNode = nodePrev;
				}
			}
		}

        #endregion HandleChildNodes

		#endregion Protected Methods
		#endregion Protected Members

		protected override void SetNodeAction(ITreeNode node)
		{
			base.SetNodeAction(node);
			// For nodes flagged More, the base action is kept but ItemCount is cleared on taxonomy
			// nodes; other node types are left as they are.
			if (node.More)
			{
                var taxonomyNode = node as ITaxonomyTreeNode;
                if (taxonomyNode != null)
                {
                    taxonomyNode.ItemCount = 0;
                }
			}
		}
	}
}
