using System;
using System.Web.UI;
using Jallavik.Telerik.WebControls.RadEditorUtils;

namespace Jallavik.Telerik.WebControls.EditorDialogControls
{
	/// <summary>
	/// Base of the editor's dialogs (user controls). It writes the dialog's localization script,
	/// from DialogMain.xml and the dialog's own file in ./Localization/{Language}/, before the
	/// dialog's markup.
	/// </summary>
	public class BaseDialogControl : UserControl
	{
		private InternalDialogParameters _dialogParameters = new InternalDialogParameters();

		public InternalDialogParameters DialogParameters
		{
			get { return _dialogParameters; }
			set { _dialogParameters = value; }
		}

		/// <summary>
		/// The dialog parameter "Language", "en-US" when there is none.
		/// </summary>
		public string Language
		{
			get { return DialogParameters["Language"] as string ?? "en-US"; }
		}

		/// <summary>
		/// The name of the dialog class of this assembly that the page's control derives from, e.g.
		/// "LinkManager"; its localization file has this name.
		/// </summary>
		protected string DialogName
		{
			get
			{
				Type type = GetType();
				while (type.Assembly != typeof(BaseDialogControl).Assembly)
				{
					type = type.BaseType;
				}
				return type.Name;
			}
		}

		protected override void Render(HtmlTextWriter writer)
		{
			writer.Write(new LocalizationBuilder(Language, LocalizationType.Dialog, DialogName, Request).ToScriptString());
			base.Render(writer);
		}
	}

	/// <summary>
	/// Base of the file-browser dialogs; a dialog adds its own script through
	/// GetAdditionalJavaScript, written after its markup.
	/// </summary>
	public class BaseBrowserControl : BaseDialogControl
	{
		protected virtual string GetAdditionalJavaScript()
		{
			return String.Empty;
		}

		protected override void Render(HtmlTextWriter writer)
		{
			base.Render(writer);
			string script = GetAdditionalJavaScript();
			if (script.Length > 0)
			{
				writer.Write("<script type=\"text/javascript\">{0}</script>", script);
			}
		}
	}
}
