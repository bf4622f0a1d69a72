namespace Jallavik.Cms.Controls
{
    using System;
    using System.Xml;
    using System.Web.UI;
    using System.Drawing;
    using System.ComponentModel;
    using System.ComponentModel.Design;
    using System.Windows.Forms;
    using System.Web.UI.WebControls;
    using System.Collections;
    using System.Text;
    using System.Web;
    using System.Drawing.Design;
    using Jallavik.Cms;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Commerce;
    using Newtonsoft.Json;
    using Jallavik.Cms.Organization;
    using CType = Jallavik.Cms.Common.EkFunctions;

    #region Editor
    #region HtmlEditUITypeEditor
    /// <summary>
    /// Summary description for HtmlEditUITypeEditor.
    /// </summary>
    public class HtmlEditUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        /// <summary>
        /// Modal is returned only when there is a component instance to edit; otherwise the base
        /// style applies.
        /// </summary>
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            // Determines whether GetEditStyle is supported and how. In this case, a single editor button will appear. 
            // Clicking it will show your custom control.
            if (context != null)
            {
                if (context.Instance != null)
                    return System.Drawing.Design.UITypeEditorEditStyle.Modal;
                else
                    return base.GetEditStyle(context);
            }
            else
                return base.GetEditStyle(context);
        }
        /// <summary>
        /// Without both a context and a service provider, the value is returned unchanged.
        /// </summary>
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
        {

            // The condition checks for the correct conversion of the value to null and IServiceProvider to null.
            // This is optional.

            if ((context != null) && (provider != null))
            {
                // make sure error are there are in the equipment 
                if (context.Instance != null)
                {
                    // The context instance is cast directly, so this editor only works on
                    // properties of HtmlEditor; any other host throws InvalidCastException.
                    HtmlEditor myEditor = (HtmlEditor)context.Instance;
                    // 1033 is used as the dialog language when the editor has no language set (0).
                    int editorLang = 1033;
                    if (myEditor.Language != 0)
                    {
                        editorLang = myEditor.Language;
                    }
                    CmsExplorer myExplorer = new CmsExplorer(DisplayType.dtTaxonomy, value, editorLang);
                    if (myExplorer.ShowDialog() == DialogResult.OK)
                    {
                        long id = myExplorer.GetSelectedID();
                        int lang = myExplorer.LanguageID;
                        // A zero ID from the dialog means nothing was picked, so the previous
                        // value is kept.
                        if (id != 0)
                        {
                            value = id;
                        }
                        // The dialog language is copied back only when the editor already had a
                        // specific language; otherwise the editor is reset to 0.
                        if ((lang > 0) && (myEditor.Language != 0))
                        {
                            myEditor.Language = lang;
                        }
                        else
                        {
                            myEditor.Language = 0;
                        }
                    }
                    // Dispose runs only after a normal return from ShowDialog; an exception in the
                    // dialog skips it.
                    myExplorer.Dispose();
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
    #endregion
    #region htmleditor.cs
    /// <summary>
    /// The designer markup uses the jsEditor tag name for this control.
    /// </summary>
    [ToolboxData("<{0}:jsEditor runat=server></{0}:jsEditor>")]
    [ToolboxBitmap("HtmlEditor.bmp")]
    internal class jsEditor : Jallavik.Editors.JavascriptEditorControls.JavascriptEditor
    {
    }
    #endregion
    #endregion

    #region GetFolderIDUITypeEditor
    public class GetFolderIDUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            // Determines whether GetEditStyle is supported and how. In this case, a single editor button will appear. 
            // Clicking it will show your custom control.

            if (context != null)
            {
                if (context.Instance != null)
                    return System.Drawing.Design.UITypeEditorEditStyle.Modal;
                else
                    return base.GetEditStyle(context);
            }
            else
                return base.GetEditStyle(context);
        }
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
        {


            // The condition checks for the correct conversion of the value to null and IServiceProvider to null.
            // This is optional.


            if ((context != null) && (provider != null))
            {
                // make sure error are there are in the equipment 
                if (context.Instance != null)
                {
                    // The context instance must be an IndexSearch; other hosts throw
                    // InvalidCastException.
                    IndexSearch myEditor = (IndexSearch)context.Instance;
                    int editorLang = 1033; // default to English
                    if (myEditor.LanguageID != 0)
                    {
                        editorLang = myEditor.LanguageID;
                    }
                    CmsExplorer myExplorer = new CmsExplorer(DisplayType.dtFolder, value, editorLang);
                    if (myExplorer.ShowDialog() == DialogResult.OK)
                    {
                        // Unlike the taxonomy editor, the folder ID is taken even when it is 0.
                        value = myExplorer.GetFolderID();
                        if ((myExplorer.LanguageID > 0) && (myEditor.LanguageID != 0))
                        {
                            myEditor.LanguageID = myExplorer.LanguageID;
                        }
                        else
                        {
                            // This branch clears Language, not LanguageID, which the other branch
                            // sets.
                            myEditor.Language = 0;	// so that the correct folder(s) appear otherwise we have a diff language Id but folder
                        }
                    }
                    myExplorer.Dispose();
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
    #endregion
    #region XMLConfigIDUITypeEditor
    /// <summary>
    /// Summary description for XMLConfigIDUITypeEditor.
    /// </summary>
    public class XMLConfigIDUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            // Determines whether GetEditStyle is supported and how. In this case, a single editor button will appear. 
            // Clicking it will show your custom control.

            if (context != null)
            {
                if (context.Instance != null)
                    return System.Drawing.Design.UITypeEditorEditStyle.Modal;
                else
                    return base.GetEditStyle(context);
            }
            else
                return base.GetEditStyle(context);
        }
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
        {


            // The condition checks for the correct conversion of the value to null and IServiceProvider to null.
            // This is optional.


            if ((context != null) && (provider != null))
            {
                // make sure error are there are in the equipment 
                if (context.Instance != null)
                {
                    IndexSearch myEditor = (IndexSearch)context.Instance;
                    int editorLang = 1033; // default to English
                    if (myEditor.LanguageID != 0)
                    {
                        editorLang = myEditor.LanguageID;
                    }
                    CmsExplorer myExplorer = new CmsExplorer(DisplayType.dtAssetConfig, value, editorLang);
                    // CmsType is set again after construction with the same display type passed to
                    // the constructor.
                    myExplorer.CmsType = DisplayType.dtAssetConfig;
                    if (myExplorer.ShowDialog() == DialogResult.OK)
                    {
                        // The selected ID is assigned unconditionally, so 0 replaces the previous
                        // config ID.
                        value = myExplorer.GetSelectedID();

                        if ((myExplorer.LanguageID > 0) && (myEditor.LanguageID != 0))
                        {
                            myEditor.LanguageID = myExplorer.LanguageID;
                        }
                        else
                        {
                            myEditor.Language = 0;	// so that the correct folder(s) appear otherwise we have a diff language Id but folder
                        }

                    }
                    myExplorer.Dispose();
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
    #endregion
    #region SearchParmColUITypeEditor
    /// <summary>
    /// Summary description for SearchParmColUITypeEditor.
    /// </summary>
    public class SearchParmColUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        private System.Collections.Hashtable BuildSearchParm(string xml)
        {
            System.Collections.Hashtable searchCol = new System.Collections.Hashtable();
            XmlDocument parmDoc = new XmlDocument();
            // With no resolver, external entities and DTD references in the parameter XML are not
            // fetched while loading.
            parmDoc.XmlResolver = null;
            // The stored parameter XML is kept HTML-encoded, so it is decoded before parsing;
            // EditValue re-encodes on the way out to keep the round trip symmetric.
            parmDoc.LoadXml(System.Web.HttpUtility.HtmlDecode(xml));
            // Only children of the first node are read, so the collection element must come first
            // in the document with no declaration or comment ahead of it.
            foreach (XmlNode nd in parmDoc.FirstChild)
            {
                // A node missing any expected attribute throws on a null Attributes entry and is
                // skipped here, so one malformed Param drops only itself, not the whole
                // collection.
                try
                {
                    System.Collections.Hashtable dVals = new System.Collections.Hashtable();
                    dVals.Add("ID", nd.Attributes["Id"].Value.ToString());
                    dVals.Add("XPath", nd.Attributes["XPath"].Value.ToString());
                    dVals.Add("DataType", nd.Attributes["DataType"].Value.ToString());
                    dVals.Add("SearchType", nd.Attributes["SearchType"].Value.ToString());
                    // For boolean parameters the SearchType attribute doubles as Value1 and Value2
                    // is left empty, so Value1 and Value2 attributes are not required on such
                    // nodes.
                    if (nd.Attributes["DataType"].Value.ToString().ToLower() == "boolean")
                    {
                        dVals.Add("Value1", nd.Attributes["SearchType"].Value.ToString());
                        dVals.Add("Value2", "");
                    }
                    else
                    {
                        dVals.Add("Value1", nd.Attributes["Value1"].Value.ToString());
                        dVals.Add("Value2", nd.Attributes["Value2"].Value.ToString());
                    }
                    // Entries are keyed by Id plus XPath, e.g. Id 1 and XPath /root/a give
                    // "1_/root/a"; a repeated pair makes Add throw and that node is skipped by the
                    // catch.
                    searchCol.Add(nd.Attributes["Id"].Value.ToString() + "_" + nd.Attributes["XPath"].Value.ToString(), dVals);
                }
                catch { }
            }
            return searchCol;
        }

        private System.Collections.Hashtable m_SearchCol = new System.Collections.Hashtable();
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            // Determines whether GetEditStyle is supported and how. In this case, a single editor button will appear. 
            // Clicking it will show your custom control.

            if (context != null)
            {
                if (context.Instance != null)
                    return System.Drawing.Design.UITypeEditorEditStyle.Modal;
                else
                    return base.GetEditStyle(context);
            }
            else
                return base.GetEditStyle(context);
        }
        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, IServiceProvider provider, object value)
        {



            // The condition checks for the correct conversion of the value to null and IServiceProvider to null.
            // This is optional.


            if ((context != null) && (provider != null))
            {
                // make sure error are there are in the equipment 
                if (context.Instance != null)
                {
                    System.Text.StringBuilder searchText = new StringBuilder();
                    IndexSearch myEditor = (IndexSearch)context.Instance;
                    int editorLang = 1033; // default to English
                    if (myEditor.LanguageID != 0)
                    {
                        editorLang = myEditor.LanguageID;
                    }
                    BuildSearchCol myExplorer = new BuildSearchCol();
                    string sRetVal = string.Empty;
                    sRetVal = System.Web.HttpUtility.HtmlDecode(myEditor.SearchParmXML);
                    // If the search builder cannot initialise for the configured XML config, the
                    // existing parameters are returned re-encoded and unchanged.
                    if (!(myExplorer.Init(myEditor.XmlConfigId, editorLang)))
                    {
                        return Jallavik.Cms.Common.EkFunctions.HtmlEncode(sRetVal);
                    }

                    // When SearchParmXML is empty, m_SearchCol starts out empty for this edit.
                    if (myEditor.SearchParmXML != string.Empty)
                    {
                        try
                        {
                            m_SearchCol = BuildSearchParm(myEditor.SearchParmXML);
                        }
                        catch (System.Exception e)
                        {
                            // A parse failure puts the exception message in value, but value is
                            // overwritten below with the encoded sRetVal before returning.
                            value = e.Message.ToString();
                        }
                    }
                    else
                    {
                        m_SearchCol = new System.Collections.Hashtable();
                    }
                    myExplorer.LoadXPaths(m_SearchCol);
                    if (myExplorer.ShowDialog() == DialogResult.OK)
                    {
                        m_SearchCol = myExplorer.GetXPath();
                        try
                        {
                            searchText = new System.Text.StringBuilder();
                            // PARSE SEARCH PARAMETER NOW
                            // <collection><Param Id='1' XPath='/root/NestedGrid/Identification/@attribute' DataType='Number' SearchType='equals' Value1='1' Value2='2'/></collection>
                            foreach (string o in m_SearchCol.Keys)
                            {
                                System.Collections.Hashtable g = (System.Collections.Hashtable)m_SearchCol[o];
                                // Empty entries from the dialog are left out of the output XML.
                                if (g.Count > 0)
                                {
                                    // Attribute values are XML-escaped before being concatenated,
                                    // so quotes or angle brackets inside a value stay well formed.
                                    searchText.Append("<Param Id=\"" + System.Security.SecurityElement.Escape(g["ID"].ToString()) + "\" XPath=\"" + System.Security.SecurityElement.Escape(g["XPath"].ToString()) + "\" DataType=\"" + System.Security.SecurityElement.Escape(g["DataType"].ToString()) + "\" SearchType=\"" + System.Security.SecurityElement.Escape(g["SearchType"].ToString()) + "\" Value1=\"" + System.Security.SecurityElement.Escape(g["Value1"].ToString()) + "\" Value2=\"" + System.Security.SecurityElement.Escape(g["Value2"].ToString()) + "\" />");
                                }
                            }
                            // An empty builder yields an empty string rather than an empty
                            // collection element, which clears the search parameters.
                            if (searchText.Length > 1)
                            {
                                sRetVal = "<collection>" + searchText.ToString() + "</collection>";
                            }
                            else
                            {
                                sRetVal = "";
                            }

                        }
                        catch { }


                    }
                    myExplorer.Dispose();
                    // On cancel, sRetVal still holds the decoded original, so encoding it here
                    // returns the previous value.
                    value = Jallavik.Cms.Common.EkFunctions.HtmlEncode(sRetVal);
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
    #endregion
    #region hitMarker
    /// <summary>
    /// Summary description for HitsMarkerTypeConverter.
    /// </summary>
    class HitsMarkerTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// The marker choices are a fixed list; "(Image)" and "(Custom)" are literal choice
        /// strings, not marker characters.
        /// </summary>
        public override StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            return new StandardValuesCollection(new string[] {
                                "*",
                                "#",
                                "+",
                                "(Image)",
                                "(Custom)"
								 });
        }
    } 
    #endregion
}
