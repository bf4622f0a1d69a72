/*
 * Lets a designer pick a content item for a control property through a modal CmsExplorer dialog.
 * GetEditStyle asks the property grid for a modal editor whenever there is an instance to edit.
 * EditValue then works out which kind of control is being edited and picks the language and
 * display type to open the dialog with. After an OK result it returns the chosen ID and writes the
 * chosen language back to that control. The edited object is identified both by its lowercased
 * runtime type name and by a type test, so a subclass with a different name is not recognised.
 * Without a context, provider or instance the incoming value is returned untouched.
 */
using System;
using System.Drawing.Design;
using System.ComponentModel;

namespace Jallavik.Cms.Controls
{
    public class ContentBlockUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        /// <summary>
        /// Modal makes the property grid offer an ellipsis button that leads to EditValue; with no
        /// instance the base UITypeEditor style is used, which is None.
        /// </summary>
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle (context);
        }

        /// <summary>
        /// Returns the original value unless the dialog is confirmed with a non-zero selection, so
        /// cancelling, or confirming with nothing selected, leaves the property as it was.
        /// </summary>
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
        {
            if ((context != null) && (provider != null))
            {
                if (context.Instance != null)
                {
                    // At most one of these flags ends up true, since each test below compares
                    // against a different type name.
                    bool bMetaData = false 
                        , bBreadCrumb = false 
                        , bContentRating = false 
                        , bHtmlEditor = false 
                        , bProductType = false 
                        , bFolderBreadcrumb = false 
                        , bContentBlock = false 
                        , bJallavikCatalog = false
                        , bImageControl = false
                        , bAssetControl = false;

                    // Metadata and breadcrumb instances are recognised only so they can be
                    // excluded from both the language lookup and the language write-back further
                    // down.
                    if ((context.Instance.GetType().Name.ToLower() == "metadata") && (context.Instance is MetaData))
                    {
                        bMetaData = true;
                    }
                    else if ((context.Instance.GetType().Name.ToLower() == "breadcrumb") && (context.Instance is BreadCrumb))
                    {
                        bBreadCrumb = true;
                    }
                    // For these kinds the typed reference is kept alongside the flag, because its
                    // LanguageID or ContentLanguage is read before the dialog opens and written
                    // after it closes.
                    ContentRating plidContentRating = null;
                    if (context.Instance.GetType().Name.ToLower() == "contentrating")
                    {
                        plidContentRating = context.Instance as ContentRating;
                        if (plidContentRating != null)
                        {
                            bContentRating = true;
                        }
                    }
                    Jallavik.ContentDesigner.ContentDesigner plidHtmlEditor = null;
                    if (context.Instance.GetType().Name.ToLower() == "htmleditor")
                    {
                        plidHtmlEditor = context.Instance as Jallavik.ContentDesigner.ContentDesigner;
                        if (plidHtmlEditor != null)
                        {
                            bHtmlEditor = true;
                        }
                    }
                    FolderBreadcrumb plidFolderBreadcrumb = null;
                    if (context.Instance.GetType().Name.ToLower() == "folderbreadcrumb")
                    {
                        plidFolderBreadcrumb = context.Instance as FolderBreadcrumb;
                        if (plidFolderBreadcrumb != null)
                        {
                            bFolderBreadcrumb = true;
                        }
                    }
                    ContentBlock plidContentBlock = null;
                    if (context.Instance.GetType().Name.ToLower() == "contentblock")
                    {
                        plidContentBlock = context.Instance as ContentBlock;
                        if (plidContentBlock != null)
                        {
                            bContentBlock = true;
                        }
                    }
                    else if ((context.Instance.GetType().Name.ToLower() == "ektroncatalogpart") && (context.Instance is JallavikCatalogPart))
                    {
                        bJallavikCatalog = true;
                    }
                    ImageControl plidImageControl = null;

                    if (context.Instance.GetType().Name.ToLowerInvariant() == "imagecontrol")
                    {
                        plidImageControl = context.Instance as ImageControl;
                        if (plidImageControl != null)
                        {
                            bImageControl = true;
                        }
                    }

                    AssetControl plidAssetControl = null;
                    if (context.Instance.GetType().Name.ToLower() == "assetcontrol")
                    {
                        plidAssetControl = context.Instance as AssetControl;
                        if (plidAssetControl != null)
                        {
                            bAssetControl = true;
                        }
                    }

                    // Fallback language handed to the dialog when the control has none set.
                    // Example: a ContentBlock with LanguageID 0 keeps this value, while one with
                    // LanguageID 5 opens the dialog in language 5.
                    int iLangType = 1033;

                    // Only the matching control kind with a non-zero language overrides the
                    // fallback. A catalog part skips the image and asset checks and so always
                    // keeps the fallback.
                    if (!(bMetaData || bBreadCrumb))
                    {
                        if (bContentRating && plidContentRating.LanguageID != 0)
                        {
                            iLangType = plidContentRating.LanguageID;
                        }
                        else if (bHtmlEditor && plidHtmlEditor.ContentLanguage != 0)
                        {
                            iLangType = plidHtmlEditor.ContentLanguage;
                        }
                        else if (bFolderBreadcrumb && plidFolderBreadcrumb.LanguageID != 0)
                        {
                            iLangType = plidFolderBreadcrumb.LanguageID;
                        }
                        else if (bContentBlock && plidContentBlock.LanguageID != 0)
                        {
                            iLangType = plidContentBlock.LanguageID;
                        }
                        else if (bJallavikCatalog == false)
                        {
                            if (bImageControl && plidImageControl.LanguageID != 0)
                            {
                                iLangType = plidImageControl.LanguageID;
                            }
                            else if (bAssetControl && plidAssetControl.LanguageID != 0)
                            {
                                iLangType = plidAssetControl.LanguageID;
                            }
                        }
                    }

                   
                    // The editor, image and asset controls open the dialog in their own modes;
                    // every other kind, content blocks included, uses the default listing.
                    DisplayType type = DisplayType.Default;


                    if (bHtmlEditor)
                        type = DisplayType.HTML_Editor;
                    else if (bImageControl)
                        type = DisplayType.Image;
                    else if (bAssetControl)
                        type = DisplayType.Asset;


                    CmsExplorer cms = new CmsExplorer(type, value, iLangType);
                    cms.CmsType = type;

                    // Any result other than OK skips both the ID update and the language update.
                    if (cms.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        long iResult = cms.GetSelectedID();
                        int langID = cms.LanguageID;
                        // A zero selection is treated as no choice, so the current value survives
                        // an OK with nothing picked.
                        if (iResult != 0)
                        {
                            value = iResult;
                        }
                        // The write-back mirrors the lookup above. A positive language from the
                        // dialog is stored only if the control already had a non-zero language.
                        // Otherwise the control's Language property is set to 0, except for the
                        // editor, whose ContentLanguage is set to 0 instead. Example: a
                        // ContentBlock with LanguageID 0 and a dialog language of 5 ends with
                        // Language 0, not 5.
                        if (!(bMetaData || bBreadCrumb))
                        {
                            if (bContentRating)
                            {
                                if (langID > 0 && plidContentRating.LanguageID != 0)
                                {
                                    plidContentRating.LanguageID = langID;
                                }
                                else
                                {
                                    plidContentRating.Language = 0;
                                }
                            }
                            else if (bHtmlEditor)
                            {
                                if (langID > 0 && plidHtmlEditor.ContentLanguage != 0)
                                {
                                    plidHtmlEditor.ContentLanguage = langID;
                                }
                                else
                                {
                                    plidHtmlEditor.ContentLanguage = 0;
                                }
                            }
                            else if (bFolderBreadcrumb)
                            {
                                if (langID > 0 && plidFolderBreadcrumb.LanguageID != 0)
                                {
                                    plidFolderBreadcrumb.LanguageID = langID;
                                }
                                else
                                {
                                    plidFolderBreadcrumb.Language = 0;
                                }
                            }
                            else if (bContentBlock)
                            {
                                if (langID > 0 && plidContentBlock.LanguageID != 0)
                                {
                                    plidContentBlock.LanguageID = langID;
                                }
                                else
                                {
                                    plidContentBlock.Language = 0;
                                }
                            }
                            else if (bJallavikCatalog == false)
                            {
                                if (bImageControl)
                                {
                                    if (langID > 0 && plidImageControl.LanguageID != 0)
                                    {
                                        plidImageControl.LanguageID = langID;
                                    }
                                    else
                                    {
                                        plidImageControl.Language = 0;
                                    }
                                }
                                else if (bAssetControl)
                                {
                                    if (langID > 0 && plidAssetControl.LanguageID != 0)
                                    {
                                        plidAssetControl.LanguageID = langID;
                                    }
                                    else
                                    {
                                        plidAssetControl.Language = 0;
                                    }
                                }
                            }
                        }
                    }
                    // The dialog is disposed after every ShowDialog call, whatever the result,
                    // because a form shown modally is not disposed when it closes.
                    cms.Dispose();

                   
                    return value;
                }
                else
                {
                    return value;
                }
            }
            return value;
        }

    }
}
