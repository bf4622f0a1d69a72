using System.Diagnostics.CodeAnalysis;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo ButtonSet control Events class.
    /// </summary>
    public class ButtonSetEvents : WidgetPropertiesBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ButtonSetEvents"/> class.
        /// </summary>
        public ButtonSetEvents()
        {
        }
    }
}
