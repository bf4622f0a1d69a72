/*
 * Gives the designer's property grid a modal picker for a content ID. It opens a CmsExplorer
 * dialog, returns the chosen ID, and writes the chosen language back onto the control being
 * edited. The edited instance's runtime type name, lower-cased, picks one of five control kinds.
 * That choice sets both the dialog's starting language and how the language is written back.
 * Metadata and breadcrumb controls only receive the ID and never a language.
 */
using System;
using System.Windows.Forms;
using System.Drawing.Design;
using System.ComponentModel;
using Jallavik.Cms;
using Jallavik.Cms.Content;
using Jallavik.Cms.Common;
using Jallavik.Cms.Controls;
using Jallavik.ContentDesigner;


namespace Jallavik.Cms.Controls
{
	public class BlogPostUITypeEditor : UITypeEditor
	{
		/// <summary>
		/// Returns Modal only when the grid supplies an instance, which matches the guard in
		/// EditValue.
		/// </summary>
		public override UITypeEditorEditStyle GetEditStyle (ITypeDescriptorContext context)
		{
			if (context != null && context.Instance != null)
			{
				return UITypeEditorEditStyle.Modal;
			}
			return base.GetEditStyle (context);
		}

		public override object EditValue (ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			// Without a context, a provider and an instance, no dialog opens and the incoming
			// value comes back unchanged.
			if(context != null && provider != null && context.Instance != null)
			{
				//This happens when you use the designer
				bool ismetadata = false;
				bool isbreadcrumb = false;
				bool iscontentrating = false;
				bool ishtmleditor = false;
				ContentBlock cb = null;
				ContentRating cr = null;
				HtmlEditor hs = null;

				// A type whose name matches none of the four listed names is cast to ContentBlock,
				// so an unrelated type throws at that cast.
				if (context.Instance.GetType().Name.ToLower() == "metadata")
				{
					_ = (MetaData)context.Instance;
					ismetadata = true;
				}
				else if (context.Instance.GetType().Name.ToLower() == "breadcrumb")
				{
					_ = (BreadCrumb)context.Instance;
					isbreadcrumb = true;
				}
				else if (context.Instance.GetType().Name.ToLower() == "contentrating")
				{
					cr = (ContentRating)context.Instance;
					iscontentrating = true;
				}
				else if (context.Instance.GetType().Name.ToLower() == "htmleditor")
				{
					hs = (HtmlEditor)context.Instance;
					ishtmleditor = true;
				}
				else
					cb = (ContentBlock)context.Instance;

				// This is the dialog's starting language. It stays 1033 for metadata and
				// breadcrumb controls, and when the control's own language is 0.
				int languageId = 1033;

				if (!ismetadata && !isbreadcrumb)
				{
					if (iscontentrating)
					{
						if (cr.LanguageID != 0)
							languageId = cr.LanguageID;
					}
					else if(ishtmleditor)
					{
						if(hs.Language != 0)
						{
							languageId = hs.Language;
						}
					}
					else
					{
						if (cb.LanguageID != 0)
							languageId = cb.LanguageID;
					}
				}

                DisplayType displayType = DisplayType.Content;

				// HtmlEditor browses smart forms; every other kind browses content.
				if(ishtmleditor)
					displayType = DisplayType.SmartForm;

				CmsExplorer explorer = new CmsExplorer (displayType, value, languageId);
				explorer.CmsType = displayType;

				if (explorer.ShowDialog () == DialogResult.OK)
				{
					long id = (explorer.GetSelectedID ());
					int langid = explorer.LanguageID;

					// A selected ID of 0 keeps the previous value, so confirming with nothing
					// selected does not clear the property.
					if(id != 0)
                        value = id;

					// A positive dialog language is stored only if the control already had a
					// nonzero language; otherwise Language is set to 0. Example: control language
					// 3 and dialog language 5 stores 5, while control language 0 leads to Language
					// = 0.
					if(!ismetadata && !isbreadcrumb)
					{
						if(iscontentrating)
						{
							if(langid > 0 && cr.LanguageID != 0)
								cr.LanguageID = langid;
							else
								cr.Language = 0;
						}
						else if (ishtmleditor)
						{
							if( langid > 0 && hs.Language != 0)
							{
								hs.Language = langid;
							}
							else
							{
								hs.Language = 0;
							}
						}
						else
						{
							if(langid > 0 && cb.LanguageID != 0)
								cb.LanguageID = langid;
							else
								cb.Language = 0;
						}
					}
				}

				// The dialog is disposed after both OK and cancel.
				explorer.Dispose ();
				return value;
			}
			return value;
		}
	}
}
