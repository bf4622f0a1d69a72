/*
 * Tree control whose nodes are ContextMenuTreeNode; it uses a ContextMenuTreeDataProcessor by
 * default and picks its .ascx template from the DefaultTemplate mode. Markup children must be
 * ContextMenuTreeItem elements, which are added to Controls.
 */
using System;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.ComponentModel;
using System.Drawing;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// ContextMenuTree
	/// </summary>
	[ToolboxItem(true)]
	[ToolboxData("<{0}:ContextMenuTree runat=\"server\"></{0}:ContextMenuTree>")]
	[ToolboxBitmap(typeof(TextField), "Resources.Jallavik.bmp")]
	[ParseChildren(typeof(ContextMenuTreeItem))]
	public class ContextMenuTree : TreeBase<ContextMenuTreeNode>
	{
		public ContextMenuTree()
		{
			this.DefaultProcessor = new ContextMenuTreeDataProcessor();
		}

		/// <summary>
		/// DefaultTemplate Property
		/// </summary>
		public override TreeDefaultTemplate DefaultTemplate
		{
			get { return base.DefaultTemplate; }
			set { base.DefaultTemplate = value; }
		}

		protected override string DefaultTemplatePath
		{
			get
			{
				// ClientRender and ServerRender each map to their own template under UIPath, and
				// any other mode falls back to the base path.
				if (this.DefaultTemplate == TreeDefaultTemplate.ClientRender)
				{
					return this.ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/ContextMenuTree/ClientRender/ContextMenuTreeTemplate.ascx";
				}
				else if (this.DefaultTemplate == TreeDefaultTemplate.ServerRender)
				{
					return this.ICmsContextService.UIPath + "/Templates/ZenteTo/Tree/ContextMenuTree/ServerRender/ContextMenuTreeTemplate.ascx";
				}

				return base.DefaultTemplatePath;
			}
		}

		protected override void AddParsedSubObject(object obj)
		{
			// Add secondary XML properties to Controls collection
			var item = obj as ContextMenuTreeItem;
			if (item != null)
				this.Controls.Add(item);

			else {
				
				// Whitespace between items arrives as a LiteralControl and is dropped; any other
				// type throws.
				if (!(obj is LiteralControl))
					throw new ArgumentException("Item type must be ContextMenuTreeItem");
			}
		}

		/// <summary>
		/// Hidden from the designer and editor; a plain auto-property that overrides the base.
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public override bool UseInternalAdmin
		{
			get;
			set;
		}
	}
}
