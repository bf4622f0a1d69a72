/*
 * A designer editor that lets the user pick a calendar ID from a modal CmsExplorer dialog. The
 * modal style is used only when an instance is being edited. A nonzero selection replaces the
 * current value, and a zero selection or a cancelled dialog keeps it. When the edited object is a
 * Calendar, its LanguageID picks the dialog language; otherwise 1033 is used. The dialog is
 * disposed after every use.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Displays a dialog to allow selection of a calendar.
	/// </summary>
	public class CalendarUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			if (context != null)
			{
				if (context.Instance != null)
				{
					return UITypeEditorEditStyle.Modal;
				}
				else
				{
					return base.GetEditStyle(context);
				}
			}
			else
			{
				return base.GetEditStyle(context);
			}
		}

		/// <summary>
		/// Displays a selection dialog for Calendars
		/// </summary>
		/// <param name="context"></param>
		/// <param name="provider"></param>
		/// <param name="value"></param>
		/// <returns></returns>
		public override object EditValue(ITypeDescriptorContext context, System.IServiceProvider provider, object value)
		{
			if ((context != null) && (provider != null))
			{
				if (context.Instance != null)
				{
					Calendar item = context.Instance as Calendar;
					if (item != null)
					{
						// Uses 1033 unless the control's LanguageID is nonzero.
						int iLanguageID = 1033;
						if (item.LanguageID != 0)
						{
							iLanguageID = item.LanguageID;
						}
						// For the properties frame
						CmsExplorer CmsExplorer = new CmsExplorer(DisplayType.Calendar, value, iLanguageID);
						if (CmsExplorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
						{
							long ContentID = CmsExplorer.GetSelectedID();
							// A zero ID from the dialog keeps the existing value.
							if (ContentID != 0)
							{
								value = ContentID;
							}
							{
								if (CmsExplorer.LanguageID > 0 && item.LanguageID != 0)
									item.LanguageID = CmsExplorer.LanguageID;
								else
									item.Language = 0;
							}
						}
						CmsExplorer.Dispose();
						return value;
					}
					else
					{
						int iLanguageID = 1033;
						// For the properties frame
						CmsExplorer CmsExplorer = new CmsExplorer(DisplayType.Calendar, value, iLanguageID);
						if (CmsExplorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
						{
							long ContentID = CmsExplorer.GetSelectedID();
							if (ContentID != 0)
							{
								value = ContentID;
							}
						}
						CmsExplorer.Dispose();
						return value;
					}
				}
				else
				{
					return value;
				}
			}
			else
			{
				// No data to 'pick'
				return value;
			}
		}
	}
}
