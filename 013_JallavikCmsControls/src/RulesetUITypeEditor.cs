/*
 * A designer editor that opens a CmsExplorer dialog for business-rules rulesets, always with
 * language 1033. It shows the dialog only when an instance is being edited.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Windows.Forms;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	/// Displays a dialog to allow selection of a Business Rules Ruleset
	/// </summary>
	public class RulesetUITypeEditor : UITypeEditor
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
		public override object EditValue(ITypeDescriptorContext context, System.IServiceProvider provider, object value)
		{
			if ((context != null) && (provider != null))
			{
				if (context.Instance != null)
				{
					int iLanguageID = 1033;
					// For the properties frame
					CmsExplorer CmsExplorer = new CmsExplorer(DisplayType.BusinessRules, value, iLanguageID);
					if (CmsExplorer.ShowDialog() == DialogResult.OK)
					{
						// Unlike the calendar editor, any selected ID, zero included, replaces the
						// value when OK is pressed.
						value = CmsExplorer.GetSelectedID();
					}
					CmsExplorer.Dispose();
					return value;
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
