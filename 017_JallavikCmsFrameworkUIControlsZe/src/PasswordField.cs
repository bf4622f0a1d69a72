/*
 * Text input whose typed Value is its Text string. It is validated through ValidatingInputBase
 * with CoreValidationRules and rendered from the "PasswordField.ascx" template.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web.UI;

    [
        ToolboxData( "<{0}:PasswordField runat=server></{0}:PasswordField>" ),
        ToolboxBitmap( typeof( PasswordField ), "Resources.Jallavik.bmp" ),
    ]
    public class PasswordField : ValidatingInputBase<PasswordField, CoreValidationRules, string>
    {
        public PasswordField()
            : base()
        {
        }

        /// <summary>
        /// Value has no storage of its own, so setting Value or Text changes both.
        /// </summary>
        public override string Value
        {
            get { return this.Text; }
            set { this.Text = value; }
        }

        /// <summary>
        /// Hidden from the designer and from code completion; the template name is fixed.
        /// </summary>
        [Browsable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        protected override string DefaultTemplate
        {
            get { return "PasswordField.ascx"; }
        }
    }
}
