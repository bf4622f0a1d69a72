namespace Jallavik.Cms.Controls
{
    using System;
    using System.Drawing.Design;
    using System.ComponentModel;
    using Jallavik.Cms;
    using Jallavik.Cms.Framework.UI;

    /// <summary>
    /// About: DefaultCatalogIDUITypeEditor
    /// Creates a dialog to select a catalog.
    /// 
    /// Purpose: Shows a dialog that enables a user to select a catalog.
    /// </summary>
    /// <seealso cref="">
    /// No Seealso.
    /// </seealso>
    /// <exception >
    /// No Exceptions.
    /// </exception>
    public class DefaultCatalogIDUITypeEditor : UITypeEditor
    {
        #region Methods
        /// <summary>
        /// A modal catalog dialog is offered only when the grid supplies an instance.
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
                // See if context gives us an instance:
                if (context.Instance != null)
                {
                    // Create a dialog to let user select a catalog :
                    int languageId = 1033;
                    // The catalog dialog always opens with language 1033, and the current value is
                    // passed in as its starting selection.
                    CmsExplorer pagerDialog = new CmsExplorer(DisplayType.Catalog, value, languageId);
                    // View catalogs dialog and let user change :
                    if (pagerDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        // Get the catalog the user has selected :
                        value = pagerDialog.GetSelectedCatalog();
                    }
                    // Destroy the pager explorer dialog:
                    pagerDialog.Dispose();
                    return value;
                }
                // With no instance, or without a context or provider, the value is returned
                // unchanged.
                return value;
            }
            return value;
        }
        #endregion Methods
    }
}
