/*
 * Delegate for events raised by an IContextMenuStrategy; StrategyChangedHandler is declared with
 * this type.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    public delegate void ContextMenuStrategyChangedHandler(IContextMenuStrategy sender, EventArgs args);
}
