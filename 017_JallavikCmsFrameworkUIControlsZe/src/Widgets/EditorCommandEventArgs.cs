using System;
using System.Collections.Generic;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    public class EditorCommandEventArgs: EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="EditorCommandEventArgs"/> class.
        /// </summary>
        public EditorCommandEventArgs()
        {
            // Data starts as an empty dictionary, so handlers can add entries without a null
            // check.
            Data = new Dictionary<string, string>();
        }

        public Dictionary<string, string> Data { get; set; }
    }
}
