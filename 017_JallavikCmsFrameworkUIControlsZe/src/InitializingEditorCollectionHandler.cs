/*
 * Delegate for IContextMenu events raised while its strategy collection initializes.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public delegate void InitializingEditorCollectionHandler(IContextMenu sender, EventArgs args);
}
