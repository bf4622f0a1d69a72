using System.Web.UI;
using Jallavik.Telerik.WebControls.RadEditorUtils;

namespace Jallavik.Telerik.WebControls.EditorControls
{
	/// <summary>
	/// Base of the user controls that the editor's dialogs are made of.
	/// </summary>
	public class BaseEditorControl : UserControl
	{
	}

	/// <summary>
	/// The cell properties part of the table dialogs; it works with its dialog's parameters.
	/// </summary>
	public class CellPropertiesControl : BaseEditorControl
	{
		private InternalDialogParameters _dialogParameters;

		public InternalDialogParameters DialogParameters
		{
			get { return _dialogParameters; }
			set { _dialogParameters = value; }
		}
	}

	/// <summary>
	/// The SVG properties part of the SVG dialog.
	/// </summary>
	public class SvgPropertiesControl : BaseEditorControl
	{
	}

	/// <summary>
	/// Opens the image dialog (e.g. for a table's background image) with its dialog's parameters.
	/// </summary>
	public class ImageDialogCaller : BaseEditorControl
	{
		private InternalDialogParameters _dialogParameters;

		public InternalDialogParameters DialogParameters
		{
			get { return _dialogParameters; }
			set { _dialogParameters = value; }
		}
	}
}
