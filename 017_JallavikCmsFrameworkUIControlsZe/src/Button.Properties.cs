using Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets;
using Jallavik.Cms.Instrumentation;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Web;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo
{
	public partial class Button
	{

		/// <summary>
		/// Holds the value with its leading "#", so the getter returns a ready jQuery id selector.
		/// Setting "save" gives "#save"; setting "#save" gives "##save".
		/// </summary>
		private string selector;
		/// <summary>
		/// Button Selector
		/// </summary>
		public override string Selector
		{
			get
			{
				return selector;
			}
			set
			{
				// Prepend with Pound sign
				this.selector = "#" + value;
			}
		}

		/// <summary>
		/// Primary Icon
		/// </summary>
		[DefaultValue(null)]
		public Icons.ThemeRollerIcons PrimaryIcon
		{
			get
			{
				// With no icons object both icons read as None, so None is the same as "never
				// set".
				if (this.Options.Icons == null)
					return Icons.ThemeRollerIcons.None;

				var icon = Options.Icons.Primary;
				if (icon == null)
					return Icons.ThemeRollerIcons.None;

				return icon.GetValueOrDefault();
			}
			set
			{
				// Clearing the last icon drops the whole icons object, so no empty icons entry
				// goes into the client options.
				if (value == Icons.ThemeRollerIcons.None && this.SecondaryIcon == Icons.ThemeRollerIcons.None)
				{
					Options.Icons = null;
					return;
				}

				// The icons object is only created once one icon is set to something other than
				// None.
				if (Options.Icons == null)
					Options.Icons = new Widgets.Button.ButtonIcons();

				Options.Icons.Primary = value;
			}
		}

		/// <summary>
		/// Secondary Icon
		/// </summary>
		[DefaultValue(null)]
		public Icons.ThemeRollerIcons SecondaryIcon
		{
			get
			{
				if (this.Options.Icons == null)
					return Icons.ThemeRollerIcons.None;

				var icon = Options.Icons.Secondary;
				if (icon == null)
					return Icons.ThemeRollerIcons.None;

				return icon.GetValueOrDefault();
			}
			set
			{
				// Same rule as PrimaryIcon: the icons object exists only while at least one icon
				// is set.
				if (value == Icons.ThemeRollerIcons.None && this.PrimaryIcon == Icons.ThemeRollerIcons.None)
				{
					Options.Icons = null;
					return;
				}

				if (Options.Icons == null)
					Options.Icons = new Widgets.Button.ButtonIcons();

				Options.Icons.Secondary = value;
			}
		}

		/// <summary>
		/// Runtime Mode
		/// </summary>
		public enum MarkupMode
		{ 
			Anchor,
			Button,
			Checkbox,
			RadioButton,
			Submit
		};

		/// <summary>
		/// Gets or sets the Display Mode
		/// </summary>
		public virtual MarkupMode DisplayMode { get; set;}

		/// <summary>
		/// Detects if the button is contained within a ButtonSet
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public bool IsButtonSet { get { return this.Parent is ButtonSet;} }

		/// <summary>
		/// Handles setting the control name and ID to match the client side generated ControlID
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string CheckableControlUniqueID { get; set; }

		/// <summary>
		/// Handles setting the control name and ID to match the client side generated ControlID
		/// </summary>
		[Browsable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		public string CheckableControlClientID { get; set; }

		/// <summary>
		/// Button Options
		/// </summary>
		[Browsable(false)]
		[Bindable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal Widgets.ButtonOptions Options { get; set; }

		/// <summary>
		/// Button Client Events
		/// </summary>
		[Browsable(false)]
		[Bindable(false)]
		[EditorBrowsable(EditorBrowsableState.Never)]
		internal Widgets.ButtonEvents ClientEvents { get; set; }

		private bool isChecked;
		/// <summary>
		/// Switches the checked state of the Button; valid only for instances where the DisplayMode is 'RadioButton' or 'Checkbox'
		/// </summary>
		public virtual bool Checked
		{
			get
			{
				// On the first request the stored value is returned. On postback the posted form
				// value replaces it, so a value set in code before this read is lost.
				if (!this.Page.IsPostBack)
					return this.isChecked;

				var value = HttpContext.Current.Request.Form[this.CheckableControlUniqueID];
				// A radio button counts as checked only when the posted value is "true", and a
				// checkbox only when it is "on". A missing field reads as unchecked. Other modes
				// keep the stored value.
				if (DisplayMode == MarkupMode.RadioButton)
					this.isChecked = value == "true";

				if (DisplayMode == MarkupMode.Checkbox)
					this.isChecked = value == "on";

				return this.isChecked;
			}
			set
			{
				this.isChecked = value;
			}
		}

		private bool isIconOnly;

		private bool enabled;
		/// <summary>
		/// Determines if the button is enabled
		/// </summary>
		[DefaultValue(true)]
		public bool Enabled
		{
			get { return this.enabled; }
			set 
			{
				this.enabled = value;
				// Options must exist before this runs, which is why the constructor creates
				// Options before it sets Enabled.
				this.Options.Disabled = !this.enabled;
			}
		}
	}
}
