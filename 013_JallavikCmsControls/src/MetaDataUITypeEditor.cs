/*
 * Design-time property editor that lets a developer pick metadata in a modal CmsExplorer dialog.
 * It works with BreadCrumb controls, detected by lower-cased type name, and otherwise expects a
 * MetaDataList. The dialog opens in the control's language when one is set. On OK the selection
 * replaces the property value and the MetaDataList language is updated; on cancel or without
 * context the value comes back unchanged.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Web;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls;
using System.Windows.Forms.Design;
using System.Web.UI.Design;
using Jallavik.Cms.Content;
using Jallavik.Cms.BusinessObjects;

namespace Jallavik.Cms.Controls
{
    public class MetaDataUITypeEditor : UITypeEditor
    {
        #region Overrides
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // Modal style applies only when an instance is being edited; otherwise the base style
            // is used.
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }

            return base.GetEditStyle(context);
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (context != null && provider != null)
            {
                if (context.Instance != null)
                {
                    bool breadcrumb = false;
                    MetaDataList metadata = null;
                    if (context.Instance.GetType().Name.ToLower() == "breadcrumb")
                    {
                        BreadCrumb metadata1 = (BreadCrumb)context.Instance;
                        breadcrumb = true;
                    }
                    else
                    {
                        // Any instance that is not a BreadCrumb must be a MetaDataList, or this
                        // cast throws.
                        metadata = (MetaDataList)context.Instance;
                    }
                    // 1033 is kept for BreadCrumb controls and for lists whose LanguageID is 0.
                    int languageId = 1033;
                    if(!breadcrumb && metadata.LanguageID != 0)
                    {
                        languageId = metadata.LanguageID;
                    }
                    CmsExplorer exp = new CmsExplorer(DisplayType.Metadata, value, languageId);
                    if (exp.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        value = exp.GetSelectedMetaData();
                        if(!breadcrumb)
                        {
                            // The explorer's language is copied back only when both it and the
                            // control's language are set; otherwise Language is reset to 0.
                            if (exp.LanguageID > 0 && metadata.LanguageID != 0)
                            {
                                metadata.LanguageID = exp.LanguageID;
                            }
                            else
                            {
                                metadata.Language = 0;
                            }
                        }
                    }
                    // The dialog is disposed after both OK and cancel, before the value is
                    // returned.
                    exp.Dispose();
                    return value;

                }
                else
                {
                    return value;
                }
            }
            else
            {
                return value;
            }
        }
        #endregion
    }
}
