using System;
using System.ComponentModel;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    /// <summary>
    /// A button of a ZenteTo Dialog. The dialog writes it into the jQuery UI buttons option;
    /// a Click handler makes the button post back, and the postback raises Click here.
    /// </summary>
    public class DialogButton : Control, IPostBackEventHandler
    {
        /// <summary>
        /// Raised when the button posts back.
        /// </summary>
        public event EventHandler Click;

        /// <summary>
        /// The button's caption, also its key in the dialog's buttons option.
        /// </summary>
        public string Text { get; set; }

        /// <summary>
        /// Client script run when the button is clicked (a function or a function body).
        /// </summary>
        public string OnClientClick { get; set; }

        /// <summary>
        /// Whether the postback validates the page.
        /// </summary>
        public bool CausesValidation { get; set; }

        /// <summary>
        /// The validation group validated when CausesValidation is set.
        /// </summary>
        public string ValidationGroup { get; set; }

        /// <summary>
        /// Whether the click closes the dialog.
        /// </summary>
        [DefaultValue(false)]
        public bool CloseDialog { get; set; }

        /// <summary>
        /// True when a server Click handler is attached, so the button posts back.
        /// </summary>
        public bool HasServerEvent
        {
            get { return Click != null; }
        }

        /// <summary>
        /// Handles the button's postback.
        /// </summary>
        public void RaisePostBackEvent(string eventArgument)
        {
            if (CausesValidation)
            {
                Page.Validate(ValidationGroup);
            }
            if (Click != null)
            {
                Click(this, EventArgs.Empty);
            }
        }
    }
}
