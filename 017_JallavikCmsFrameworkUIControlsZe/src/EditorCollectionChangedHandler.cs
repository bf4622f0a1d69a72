/*
 * Delegate for IContextMenu collection-change events, with the menu passed as the typed sender.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public delegate void EditorCollectionChangedHandler(IContextMenu sender, EventArgs args);
}
