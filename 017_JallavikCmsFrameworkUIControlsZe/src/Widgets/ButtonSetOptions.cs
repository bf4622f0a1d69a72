using System.Diagnostics.CodeAnalysis;
using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core;
using Newtonsoft.Json;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo ButtonSet control Options class.
    /// </summary>
    public class ButtonSetOptions : WidgetPropertiesBase
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ButtonSetOptions"/> class with default values.
        /// </summary>
        public ButtonSetOptions()
        {
        }

        // no options available
    }
}
