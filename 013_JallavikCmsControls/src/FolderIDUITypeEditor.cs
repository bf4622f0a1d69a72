namespace Jallavik.Cms.Controls
{
    using System;
    using System.Drawing.Design;
    using System.ComponentModel;
    using System.Windows.Forms;
    using System.Windows.Forms.Design;

    ///<summary>
    /// A custom type editor.
    ///</summary>
    public class FolderIDUITypeEditor : UITypeEditor
    {
        /// <summary>
        ///   Whenever the value of the objelct changes, this is called and provide you the edit style
        /// </summary>
        /// <param name="context">The this property value is an System.ComponentModel.ITypeDescriptorContext that indicates the context in which the System.Drawing.Design.UITypeEditor.GetEditStyle(null) method is invoked.
        /// </param>
        /// <returns>
        /// A System.Drawing.Design.UITypeEditorEditStyle value that indicates the style of editor used by the
        ///   System.Drawing.Design.UITypeEditor.EditValue(null,null,null) method. If the System.Drawing.Design.UITypeEditor
        ///   does not support this method, then System.Drawing.Design.UITypeEditor.GetEditStyle(null)
        ///   returns System.Drawing.Design.UITypeEditorEditStyle.None.
        /// </returns>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // The modal picker is offered only when there is a component instance to edit;
            // otherwise the base style applies.
            if ((context != null))
            {
                if (context.Instance != null)
                {
                    return UITypeEditorEditStyle.Modal;
                }

                return base.GetEditStyle(context);
            }

            return base.GetEditStyle(context);
        }
        /// <summary>
        /// Called each time its control's value has been updated
        /// </summary>
        /// <param name="context"> The context of the editing control</param>
        /// <param name="provider"> An System.IServiceProvider that this editor can use to obtain services.</param>
        /// <param name="value"> The object to edit.</param>
        /// <returns> The new value of the object. If the value of the object has not changed, this should return the same object it was passed.</returns>

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // Without a context or provider there is nothing to show a dialog against, so the
            // value comes back unchanged.
            if (context == null || provider == null) 
            {
                return value;
            }

            if (context.Instance == null)
            {
                return value;
            }

            // A MetaDataList carries its own language, so the picker opens in that language and
            // reads the folder with GetFolderID.
            MetaDataList mdl = context.Instance as MetaDataList;
            if (mdl != null)
            {
                // A LanguageID of zero means no language is set, so the picker falls back to 1033.
                int languageId = 1033;
                if (mdl.LanguageID != 0)
                {
                    languageId = mdl.LanguageID;
                }
                // The dialog is disposed when the using block ends, whichever button closed it.
                using (CmsExplorer cmse = new CmsExplorer(DisplayType.Folders, value, languageId))
                {
                    // Cancelling leaves the value as passed in, which tells the designer that
                    // nothing changed.
                    if (cmse.ShowDialog() == DialogResult.OK)
                    {
                        value = cmse.GetFolderID();
                        if (cmse.LanguageID > 0 && mdl.LanguageID != 0)
                        {
                                mdl.LanguageID = cmse.LanguageID;
                        }
                        else
                        {
                            mdl.Language = 0;
                        }
                    }                    
                }
                return value;
            }
            else
            {
                // Other components have no language of their own, so the picker always opens with
                // 1033.
                using (CmsExplorer cmse = new CmsExplorer(DisplayType.Folders, value, 1033))
                {
                    if (cmse.ShowDialog() == DialogResult.OK)
                    {
                        long folderId = cmse.GetSelectedFolder();
                        // A selected folder of zero is treated as no selection and keeps the
                        // previous value.
                        if (folderId != 0)
                        {
                            value = folderId;                            
                        }
                    }
                }
                
            }
            return value;
        }

        ///<summary>
        ///Initializes a new instance of the <see cref="FolderIDUITypeEditor"/> class. 
        ///</summary>
        public FolderIDUITypeEditor()
        {
        }
    }
}
