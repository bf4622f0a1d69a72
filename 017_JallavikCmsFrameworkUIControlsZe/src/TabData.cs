#region Namespaces

using System;
using System.ComponentModel;
using System.Web.UI;
using System.Web.UI.WebControls;

#endregion

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// Tab serializable.
    /// </summary>
    [Serializable]
    public class TabData
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TabData" /> class.
        /// </summary>
        /// <param name="text">The text to show in the tab header.</param>
        /// <param name="content">The content that appears in the tab body.</param>
        /// <param name="selected">Indicates whether the tab is selected.</param>
        public TabData(string text = "", string content = "", bool selected = false)
        {
            // The defaults make every value non-null except PlaceHolder, which is created only
            // when Controls is read.
            this.Text = text;
            this.ContentText = content;
            this.Selected = selected;
        }

        /// <summary>
        /// Gets or sets the text shown in the tab header.
        /// </summary>
        /// <value>
        /// The text shown in the tab header.
        /// </value>
        public string Text { get; set; }

        /// <summary>
        /// Gets or sets this instance's content text.
        /// </summary>
        /// <value>
        /// This instance's content text.
        /// </value>
        public string ContentText { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is selected by default.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is selected by default; otherwise, <c>false</c>.
        /// </value>
        public bool Selected { get; set; }

        /// <summary>
        /// Gets the tab's collection of controls.
        /// </summary>
        /// <value>The tab's collection of controls.</value>
        public ControlCollection Controls
        {
            get
            {
                // Reading Controls creates the placeholder, so after any read PlaceHolder is never
                // null, even if nothing was added.
                return (this.PlaceHolder ?? (this.PlaceHolder = new PlaceHolder())).Controls;
            }
        }

        /// <summary>
        /// The placeholder containing the tab's controls.
        /// </summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        public PlaceHolder PlaceHolder { get; set; }
    }
}
