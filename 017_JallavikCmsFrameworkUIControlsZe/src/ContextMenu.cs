/*
 * Context menu that takes its item template from the ZenteTo ContextMenu folder under the CMS
 * template path and keeps its strategies in a single list.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Instrumentation;
using System.Web.UI.HtmlControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public class ContextMenu : BaseContextMenu
	{
		protected override void OnInit(EventArgs e)
		{
			var context = ServiceFactory.CreateCmsContextService();
			this.ItemTemplatePath = context.ServerControlTemplatePath + "/ZenteTo/ContextMenu/ItemTemplate.ascx";
			base.OnInit(e);
		}

		public override ICollection<IContextMenuStrategy> RetrieveStrategies()
		{
			// The list is created on the first call and reused after that, so every caller that
			// adds strategies changes the same collection.
			return _editorStrategies??(_editorStrategies = new List<IContextMenuStrategy>());
		}

		private ICollection<IContextMenuStrategy> _editorStrategies;
	}
}
