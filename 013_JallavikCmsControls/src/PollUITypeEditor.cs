/*
 * Design-time property editor (attached to Poll.PollID) that opens a modal CmsExplorer dialog on
 * the edited FormBlock, returns the chosen ID and adjusts the control's language.
 */
using System;
using System.Drawing.Design;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.WebControls.Adapters;
using System.Windows.Forms;
using System.Web;
using System.Web.UI;
using System.Xml.XPath;
using System.Xml.Xsl;
using System.ComponentModel;
using Jallavik.Cms.Common;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
  /// <summary>
  /// Summary description for PollUITypeEditor.
  /// </summary>
  public class PollUITypeEditor : UITypeEditor
  {
    /// <summary>
    /// A modal dialog is offered only when a component instance is being edited; otherwise the base
    /// style applies.
    /// </summary>
    public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
    {
      if (context != null && context.Instance != null)
          return UITypeEditorEditStyle.Modal;
      else
        return base.GetEditStyle(context);
    }

    public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
    {
      if ((context != null) && (provider != null))
      {
        if (context.Instance != null)
        {
          FormBlock muFormblock = (FormBlock)(context.Instance);
          // Used as the dialog's language when the control's LanguageID is 0.
          int _lang = 1033;
          if (muFormblock.LanguageID != 0)
          {
            _lang = muFormblock.LanguageID;
          }
          CmsExplorer cmsExpObj = new CmsExplorer(DisplayType.Form, value, _lang);

          if (cmsExpObj.ShowDialog() == System.Windows.Forms.DialogResult.OK)
          {
            long _p = cmsExpObj.GetSelectedID();
            // A selection of 0 keeps the incoming value, so a PollID of 5 stays 5.
            if (_p != 0)
              value = _p;

            // The dialog's language is copied only when both it and the control's LanguageID are
            // non-zero; otherwise Language is reset to 0.
            if ((cmsExpObj.LanguageID > 0) && (muFormblock.LanguageID != 0))
            {
              muFormblock.LanguageID = cmsExpObj.LanguageID;
            }
            else
            {
              muFormblock.Language = 0;
            }
          }
          // Runs whether or not the dialog returned OK.
          cmsExpObj.Dispose ();
        }
        return (value);
      }

      return (value);
    }
  }
}
