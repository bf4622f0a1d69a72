namespace Jallavik.Cms.Controls
{
	using System;
	using System.Drawing.Design;
	using System.ComponentModel;
	using Jallavik.Cms;

	/// <summary>
	/// About: CollectionUITypeEditor
	/// Creates a dialog to select a collection id for a Collection property.
	/// 
	/// Purpose: Shows a dialog that enables a user to select a collection id.
	/// </summary>
	/// <seealso cref="">
	/// No Seealso.
	/// </seealso>
	/// <exception >
	/// No Exceptions.
	/// </exception>
	public class CollectionUITypeEditor : System.Drawing.Design.UITypeEditor
	{

		#region Methods

		/// <summary>
		/// Ask for a modal dialog only when the property grid supplies an instance; with no context
		/// or no instance, the base style is used, so no dialog button appears.
		/// </summary>
		public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(
			System.ComponentModel.ITypeDescriptorContext context
			)
		{
			// See if context provided:
			if (context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.Modal;
			}
			return base.GetEditStyle(context);
		}

		public override object EditValue(
			System.ComponentModel.ITypeDescriptorContext context,
			System.IServiceProvider provider,
			object value
		)
		{
			// Make sure context and provider were provided :
			if (context != null && provider != null)
			{

				// See if context gives us an instance of Collection:
				if (context.Instance is Collection) {
					// The Collection's LanguageID is used for the dialog, and 1033 only when it is
					// zero.
					Collection MyCollection = (Collection)context.Instance;
					int languageId = 1033;
					if (MyCollection.LanguageID != 0 ) {
						languageId = MyCollection.LanguageID;
					}
					// Passing the current value lets the dialog start from the collection id
					// already set.
					CmsExplorer pagerDialog = new CmsExplorer(DisplayType.Collection, value, languageId);
					// View collections dialog and let user change :
					if (pagerDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						long ID = pagerDialog.GetSelectedID();
						// A zero id means nothing was picked, so the old value is kept.
						if (ID != 0)
						{
							// Get the collection id the user has selected :
							value = ID;
						}
						// The dialog's language is copied back only when both the dialog and the
						// Collection have a nonzero language; otherwise Language, not LanguageID,
						// is set to zero.
						if(pagerDialog.LanguageID > 0 && MyCollection.LanguageID != 0){
							MyCollection.LanguageID = pagerDialog.LanguageID;
						}
						else {
							MyCollection.Language = 0;
						}
					}
					// Destroy the pager explorer dialog:
					pagerDialog.Dispose();
					// Cancelling the dialog also lands here and returns the value unchanged.
					return value;
				}
				// Any other instance:
				else if (context.Instance != null)
				{
					// Create a dialog to let user select a collection id :
					CmsExplorer pagerDialog = new CmsExplorer(DisplayType.Collection, value, 1033);
					// View collections dialog and let user change :
					if (pagerDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						// Get the collection id the user has selected :
						long ID = pagerDialog.GetSelectedID();
						// Zero means no selection; the value passed in stays.
						if (ID != 0)
						{
							value = ID;
						}

						// Destroy the pager explorer dialog:
						pagerDialog.Dispose();
						return value;
					}
					// On cancel, the value passed in is returned.
					return value;
				}

			}
			// Without a context or provider, nothing is edited and the value comes back as given.
			return value;
		}

		#endregion Methods
	}
}
