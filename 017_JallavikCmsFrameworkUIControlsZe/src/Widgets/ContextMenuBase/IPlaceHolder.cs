/*
 * Contract exposing a read-only Control that serves as a placeholder.
 */
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets.ContextMenuBase
{
    public interface IPlaceHolder
    {
        Control PlaceHolder { get; }
    }
}
