/*
 * A single- or multi-line text input built on Widgets.InputBase whose typed Value is the raw Text
 * string, with no parsing or clamping. It renders through the TextField.ascx template, and the
 * constructor sets TextMode to SingleLine.
 */
using System;
using System.ComponentModel;
using System.Drawing;
using System.Web.UI;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    [ToolboxBitmap( typeof ( TextField ), "Resources.Jallavik.bmp" )]
    [ToolboxData( "<{0}:TextField runat=server></{0}:TextField>" )]
    [ParseChildren( ChildrenAsProperties = true )]
    public class TextField : Widgets.InputBase<TextField, AllValidationRules, System.String>
    {
        public TextField()
        {
            TextMode = TextModes.SingleLine;
        }

        /// <summary>
        /// Default template for the control.
        /// </summary>  
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        protected override String DefaultTemplate
        {
            get
            {
                return "TextField.ascx";
            }
        }

        public TextModes TextMode { get; set; }

        public enum TextModes
        {
            SingleLine,
            MultiLine
        }

        /// <summary>
        /// Reads and writes Text directly, so unlike the numeric fields, no fallback value is
        /// written back when the input is empty.
        /// </summary>
        public override String Value
        {
            get
            {
                return Text;
            }
            set
            {
                Text = value;
            }
        }

        public String Selector { get; set; }
    }
}
