using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// ZenteTo Autocomplete control AutocompleteSourceRequestEventArgs class.
    /// </summary>
    public class AutocompleteSourceRequestEventArgs : EventArgs
    {
        /// <summary>
        /// This is the term the user typed, taken from the callback parameter.
        /// </summary>
        public String Text { get; set; }
    }
}
