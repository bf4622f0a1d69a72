/*
 * Editor control that takes dialog settings through DialogParameters and hands them to its
 * background-image dialog caller during Load.
 */
using System;
using System.Web.UI;
using System.Web.UI.WebControls;

using Jallavik.Telerik.WebControls.RadEditorUtils;

namespace Jallavik.Telerik.WebControls.EditorControls
{
	public class TablePropertiesControl : BaseEditorControl
	{
		protected ImageDialogCaller bgImageDialogCaller;


		private InternalDialogParameters _dialogParameters;
		public InternalDialogParameters DialogParameters
		{
			get
			{
				return this._dialogParameters;
			}
			set
			{
				this._dialogParameters = value;
			}
		}


		protected override void OnLoad(EventArgs e)
		{
			base.OnLoad(e);

			// Runs after base.OnLoad, so DialogParameters must be set before Load and
			// bgImageDialogCaller must already exist.
			bgImageDialogCaller.DialogParameters = DialogParameters;
		}	
	}
}
