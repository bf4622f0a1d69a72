using System;
using System.Linq;
using System.Text;
using System.Web;
using Jallavik.Cms.Interfaces.Context;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Drawing;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	/// <summary>
	/// Draws a rich assortment of buttons
	/// </summary>
	/// <remarks>
	/// <para>The Button Control is meant to replace HTML buttons, anchors, submits, input checkboxes, and radio buttons currently used throughout Jallavik applications. The Button enables better cross-browser functionality while providing an easy to use framework for including themed buttons anywhere within applications.</para>
	/// </remarks>
	[ToolboxBitmap(typeof(Button), "Resources.Jallavik.bmp")]
	[ToolboxData("<{0}:Button runat=server ></{0}:Button>")]
	public partial class Button : Widgets.ButtonBase
	{
		/// <summary>
		/// Initializes a new instance of a <see cref="Button" />
		/// </summary>
		public Button()
		{
			// Options is created before Enabled is set, because the Enabled setter writes to
			// Options.Disabled.
			this.isIconOnly = false;
			this.DisplayMode = MarkupMode.Button;
			this.Options = new Widgets.ButtonOptions();
			this.Enabled = true;
		}

		/// <summary>
		/// Gets the associated template file(s)
		/// </summary>
		/// <param name="e">EventArgs</param>
		protected override void OnInit(EventArgs e)
		{
			// The markup template is loaded only at run time, so the designer never resolves the
			// template path.
			if (!this.DesignMode)
			{
				// Get markup template
				var context = ServiceFactory.CreateCmsContextService();
				var template = this.Page.LoadControl(context.ServerControlTemplatePath + "/ZenteTo/Button.ascx");
				this.Controls.Add(template);
			}

			base.OnInit(e);
		}

		/// <summary>
		/// Registers the Javascript jQuery initialization to create the button
		/// </summary>
		/// <param name="e">EventArgs</param>
		protected override void OnPreRender(EventArgs e)
		{
			// Hidden buttons register no packages and emit no start-up script.
			if (this.Visible)
			{
				// Register CSS and JS
				Packages.jQuery.jQueryUI.Button.Register(this, true);
				Packages.jQuery.jQueryUI.ThemeRoller.Register(this, true);
				Packages.Jallavik.CssFrameworkBase.Register(this, true);
				Packages.jQuery.Plugins.Validation.Register(this, true);

				// Default text must be set before the script is built, because it sets isIconOnly,
				// which the script reads.
				this.SetDefaultText();
				
				// Get initialization script
				this.SetInitializationScript();
			}
			base.OnPreRender(e);
		}

		protected void SetDefaultText()
		{
			if (string.IsNullOrEmpty(this.Text))
			{
				// An empty Text with at least one icon marks the button as icon-only, but Text is
				// still filled in below.
				if (this.PrimaryIcon != Icons.ThemeRollerIcons.None || this.SecondaryIcon != Icons.ThemeRollerIcons.None)
					this.isIconOnly = true;

				switch (this.DisplayMode)
				{
					case MarkupMode.Anchor:
						this.Text = "HyperlinkText";
						break;
					case MarkupMode.Button:
						this.Text = "ButtonText";
						break;
					case MarkupMode.Checkbox:
						this.Text = string.Empty;
						break;
					case MarkupMode.RadioButton:
						this.Text = string.Empty;
						break;
					case MarkupMode.Submit:
						this.Text = "SubmitText";
						break;
					default:
						break;
				}
			}
		}

		/// <summary>
		/// Renders the Javascript jQuery initialization to create the button
		/// </summary>
		protected override void SetInitializationScript()
		{
			// ClientEvents is rebuilt on every call, so events from an earlier call are never
			// carried over.
			var script = new StringBuilder();
			this.ClientEvents = new Widgets.ButtonEvents();

			// Begin initialization script
			script.Append("if($jallavik(\"" + this.Selector + "\").is(\".ui-button\")){ $jallavik(\"" + this.Selector + "\").button(\"destroy\"); }").AppendLine();
			script.Append("$jallavik(\"" + this.Selector + "\").button(").AppendLine();

			// For anchors the create handler copies the link's onclick onto its child spans, then
			// sets the link's own onclick to "return false;".
			if (this.DisplayMode == MarkupMode.Anchor)
			{
				var createScript = new StringBuilder();
				createScript.Append("    function(event, ui){").AppendLine();
				createScript.Append("        var link = $jallavik(this);").AppendLine();
				createScript.Append("        var click = link.attr(\"onclick\");").AppendLine();
				createScript.Append("        link.children(\"span\").each(function(index) { ").AppendLine();
				createScript.Append("          $jallavik(this).attr(\"onclick\", click);").AppendLine();
				createScript.Append("        });").AppendLine();
				createScript.Append("        link.attr(\"onclick\", \"return false;\");").AppendLine();
				createScript.Append("     }").AppendLine();
				
				this.ClientEvents.Create = createScript.ToString();
			}

			if (isIconOnly)
				this.Options.Text = false;

			// The options object literal is emitted only when options or events have content.
			// Otherwise the call is simply .button().
			if (this.Options.HasJson || this.ClientEvents.HasJson)
			{
				script.Append("{" + Environment.NewLine);
				if (this.Options.HasJson)
				{
				script.Append(this.Options.ToJsonString());

					// The comma is written only when both parts are present, so the object literal
					// stays valid.
					if(this.ClientEvents.HasJson)
						script.Append("," + Environment.NewLine);
				}

				if(this.ClientEvents.HasJson)
					script.Append(this.ClientEvents.ToJsonString() + Environment.NewLine);

				script.Append("}");
			}

			// Close initialization script
			script.Append(");" + Environment.NewLine);

			// Register Script With Page
			JavaScriptResolver.RegisterJavaScriptBlock(this, script.ToString(), true);
		}
	}
}
