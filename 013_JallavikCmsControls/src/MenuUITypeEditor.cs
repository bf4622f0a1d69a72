/*
 * Lets a designer edit a Menu's value through a modal CmsExplorer dialog: GetEditStyle requests
 * Modal only when an instance exists, and EditValue returns the selected ID, or the incoming value
 * otherwise.
 */
using System;
using Jallavik.Cms;
using System.ComponentModel;
using System.Drawing.Design;

namespace Jallavik.Cms.Controls
{
	public class MenuUITypeEditor : UITypeEditor
	{
		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			UITypeEditorEditStyle retval;
			if (null != context)
			{
				if (null != context.Instance)
				{
					retval = UITypeEditorEditStyle.Modal;
				}
				else
				{
					retval = base.GetEditStyle(context);
				}
			}
			else
			{
				retval = base.GetEditStyle(context);
			}
			return retval;
		}
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			object returnValue;
			if ((context != null) && (provider != null))
			{
				if (context.Instance != null)
				{
					// The cast assumes the edited instance is a Menu; any other type throws
					// InvalidCastException.
					Menu menu = (Menu)context.Instance;
					// 1033 is used whenever the menu's LanguageID is 0.
					int languageId = 1033;
					if (menu.LanguageID != 0)
					{
						languageId = menu.LanguageID;
					}
					CmsExplorer explorer = new CmsExplorer(DisplayType.Menu, value, languageId);
					if (explorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
					{
						long selectedId = explorer.GetSelectedID();
						// A selected ID of 0 keeps the incoming value.
						if (selectedId != 0)
						{
							value = selectedId;
						}
						if (explorer.LanguageID > 0 && menu.LanguageID != 0)
						{
							menu.LanguageID = explorer.LanguageID;
						}
						else
						{
							menu.Language = 0;
						}
					}
					// Runs whether or not the dialog returned OK.
					explorer.Dispose();
					returnValue = value;
				}
				else
				{
					returnValue = value;
				}
			}
			else
			{
				returnValue = value;
			}
			return returnValue;
		}

	}
}
