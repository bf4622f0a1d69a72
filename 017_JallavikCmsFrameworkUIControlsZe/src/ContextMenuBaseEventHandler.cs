/*
 * Delegate signature for events whose sender passes a ContextMenuBaseEventArgs payload.
 */
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public delegate void ContextMenuBaseEventHandler(object sender, ContextMenuBaseEventArgs e);
}
