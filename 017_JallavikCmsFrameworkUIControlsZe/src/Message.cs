/*
 * Message box control whose CSS classes follow DisplayMode. ControlClass and IconClass are
 * read-only and return fields that OnPreRender fills in. Before pre-render, and for a hidden
 * control, they keep their earlier values, which start as null. A new instance starts in Error
 * mode with ID "Message".
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
    using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
    using System.ComponentModel;
    using System.Drawing;
    using System.Web.UI;

    [
        ToolboxData( "<{0}:Message runat=\"server\"></{0}:Message>" ),
        ToolboxBitmap( typeof( Message ), "Resources.Jallavik.bmp" ),
    ]
    public class Message : MessageBase
    {
        public enum DisplayModes
        {
            Error,
            Help,
            Information,
            Success,
            Warning,
            Working
        }

        public virtual DisplayModes DisplayMode { get; set; }
        /// <summary>
        /// Internal, so other code in the assembly can set it directly; the override only returns
        /// it.
        /// </summary>
        internal string controlClass;
        [Browsable( false )]
        [Bindable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        public override string ControlClass
        {
            get { return this.controlClass; }
        }
        /// <summary>
        /// Same pattern as controlClass: assigned in OnPreRender and returned unchanged by
        /// IconClass.
        /// </summary>
        internal string iconClass;
        [Browsable( false )]
        [Bindable( false )]
        [EditorBrowsable( EditorBrowsableState.Never )]
        public override string IconClass
        {
            get { return this.iconClass; }
        }

        public Message()
        {
            this.DisplayMode = DisplayModes.Error;

            // A new control has no ID yet, so this always assigns "Message"; markup or code can
            // replace it later.
            if ( string.IsNullOrEmpty( this.ID ) )
            {
                this.ID = "Message";
            }
        }

        protected override void OnPreRender( System.EventArgs e )
        {
            base.OnPreRender( e );

            // A hidden message returns before the switch, so its classes are not updated for the
            // current mode.
            if ( this.Visible == false ) return;

            // Example: Warning sets the control class to "ui-state-highlight zenteto-warning" and
            // the icon class to "ui-icon-alert zenteto-sprite-warning".
            switch ( DisplayMode )
            {
                case DisplayModes.Error:
                    this.controlClass = "zenteto-error";
                    this.iconClass = "ui-icon-notice zenteto-sprite-exclamation";
                    break;
                case DisplayModes.Help:
                    this.controlClass = "zenteto-help";
                    this.iconClass = "ui-icon-help zenteto-sprite-help";
                    break;
                case DisplayModes.Information:
                    this.controlClass = "zenteto-information";
                    this.iconClass = "ui-icon-info zenteto-sprite-information";
                    break;
                case DisplayModes.Success:
                    this.controlClass = "zenteto-success";
                    this.iconClass = "ui-icon-circle-check zenteto-sprite-accept";
                    break;
                case DisplayModes.Warning:
                    this.controlClass = "ui-state-highlight zenteto-warning";
                    this.iconClass = "ui-icon-alert zenteto-sprite-warning";
                    break;
                case DisplayModes.Working:
                    this.controlClass = "zenteto-working";
                    this.iconClass = "ui-icon-refresh zenteto-sprite-working";
                    break;
                // Reached only when an integer outside the six named values is cast to
                // DisplayModes; both fields are then left unchanged.
                default:
                    return;
            }

        }
    }
}
