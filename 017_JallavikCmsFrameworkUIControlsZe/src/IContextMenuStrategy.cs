/*
 * A source of context menu items as Node objects, which signals changes through
 * StrategyChangedHandler.
 */
using System.Collections.Generic;

using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase.Items;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public interface IContextMenuStrategy
	{
		event ContextMenuStrategyChangedHandler StrategyChangedHandler;

		ICollection<Node> GetMenuItems();
	}
}
