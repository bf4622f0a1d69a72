/*
 * Ordering contract exposing a long Rank, marked ToolboxItem(false) so it stays out of the
 * designer toolbox.
 */
using System.ComponentModel;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase
{
	[ToolboxItem(false)]
	public interface IOrder
	{
		long Rank { get; set; }
	}
}
