/*
 * Two designer property editors that each open a modal dialog, but only when the edit concerns an
 * actual component instance. With no context or instance, they fall back to the base edit style
 * and return the value untouched. The language editor seeds its dialog with the current value and
 * returns the chosen language ID. The other editor returns the path built by its dialog, and
 * either editor keeps the original value when the dialog is not confirmed.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Drawing.Design;
    using System.Windows.Forms;

    public class SelectLanguageIDTypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle (ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            else
            {
                return base.GetEditStyle (context);
            }
        }

        public override object EditValue (ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (context != null && provider != null && context.Instance != null)
            {
                // The current value is converted to an int to preselect a language. A null value
                // becomes 0, and a non-numeric value makes Convert throw.
                using (LanguageSelectDialog languageDlg = new LanguageSelectDialog (Convert.ToInt32 (value)))
                {
                    if (languageDlg.ShowDialog() == DialogResult.OK)
                    {
                        // Only an OK result replaces the value. Any other dialog result returns
                        // the original value.
                        value = languageDlg.LanguageID;
                    }
                    return value;
                }
            }
            else
            {
                return value;
            }
        }
    }

    public class SelectWSUITypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle (ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            else
            {
                return base.GetEditStyle (context);
            }
        }

        public override object EditValue (ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (context != null && provider != null && context.Instance != null)
            {
                using (SelectWS widgetStyleDlg = new SelectWS())
                {
                    if (widgetStyleDlg.ShowDialog() == DialogResult.OK)
                    {
                        // The property receives the string built by BuildPath, not the dialog's
                        // raw selection.
                        value = widgetStyleDlg.BuildPath ();
                    }
                    return value;
                }
            }
            else
            {
                return value;
            }
        }
    }
}
