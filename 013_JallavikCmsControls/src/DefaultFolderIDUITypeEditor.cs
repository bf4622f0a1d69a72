/*
 * Design-time property editor that picks a CMS folder through a modal dialog. The dialog is
 * offered only when the grid has a component instance. EditValue opens a CmsExplorer seeded with
 * the current value and returns the chosen folder if the user confirms with OK. On any other
 * result, or when the context or provider is missing, the incoming value comes back unchanged.
 */
using System;

namespace Jallavik.Cms.Controls
{
    public class DefaultFolderIDUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return System.Drawing.Design.UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle(context);
        }

        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
        {
            if ((context != null) && (provider != null))
            {
                if (context.Instance != null)
                {
                    int LangType = 1033;
                    CmsExplorer cmsExplorer = new CmsExplorer(DisplayType.File, (value), LangType);

                    // The explorer is disposed on both the OK and cancel paths, before the value
                    // is returned.
                    if (cmsExplorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        value = (object)cmsExplorer.GetSelectedFolder();
                    }
                    cmsExplorer.Dispose();
                    return (value);
                }
            }
            return value;
        }
    }
}
