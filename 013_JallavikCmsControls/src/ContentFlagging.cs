/*
 * Renders a content-flagging widget as a web part and supplies the design-time editor for picking
 * the content it flags. Rendering goes through Fill, which runs only when the part is dirty and
 * CallBackCheck allows it. Fill gathers request data in GetMode, then BuildOutput fills a set of
 * named custom attributes and passes them with the content ID to the connection's flagging call.
 * BuildOutput then post-processes the returned markup through an optional XSLT display step and
 * placeholder replacement, and SetClean stops further rebuilds until a change marks the part dirty
 * again. The content ID comes from DefaultContentID or from a query-string parameter, and posted
 * rating fields are forwarded when this part's own form was submitted. ContentFlaggingUITypeEditor
 * lets a designer choose DefaultContentID and the part's language from a modal dialog.
 */
using System;
using System.ComponentModel;
using System.Drawing.Design;
using System.Web.UI;
using System.Web.UI.WebControls;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// DefaultProperty makes DefaultContentID the property first selected in the designer grid.
    /// </summary>
    [DefaultProperty("DefaultContentID"), ToolboxData("<{0}:ContentFlagging runat=server></{0}:ContentFlagging>")]
    public class ContentFlagging : EkXsltWebPart
    {
        private long _DefaultContentID = 0;
        private string _cssfile = "";
        private string _DynamicParameter = "";
        private string _flagtext = "Flag";
        private string _flagimg = "";
        /// <summary>
        /// Read only by ToString, which wraps Text in the toolbar markup while this is true.
        /// </summary>
        private bool WrapMe = true;
        /// <summary>
        /// Named attributes shared with the connection's flagging call. The collection is passed by
        /// reference, and its xml and xsl entries are read back after the call. Entries persist
        /// across builds, so most are added only when missing and then overwritten.
        /// </summary>
        private CustomAttributeList calCustom = new CustomAttributeList();
        private string _displaymode = "";
        private string _urlpath = "";
        private System.Collections.Specialized.NameValueCollection _urlparams = new System.Collections.Specialized.NameValueCollection();
        private long _userid = 0;
        /// <summary>
        /// Anonymous visitor key, taken from or stored in the ekContentRatingID cookie by GetMode.
        /// </summary>
        private string visitorid = "";
        private string _applpath = "";
        private string _imgpath = "";
        private string _orderby = "";
        /// <summary>
        /// Language in effect before SetContentLanguage switched it; zero means there is nothing to
        /// restore.
        /// </summary>
        private int m_LangIDBak = 0;
        private System.Drawing.Color _graphBarColor = System.Drawing.Color.LightBlue;
        private bool _authreq = false;

        public ContentFlagging()
        {
            // Writes through base.DisplayXslt, so the overriding setter, with its SetDirty and
            // DesignTimeFill calls, is not run during construction.
            base.DisplayXslt = "Dropdown with Comments";
            _cssfile = "Use Default";
        }

        #region Property - Stylesheet
        [System.ComponentModel.DefaultValue("Use Default")]
        [System.Web.UI.WebControls.WebParts.Personalizable()]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Specify the path to a style sheet for use with this sever control. The location can be relative or absolute. Select Use Default to use the default style sheet.")]
        [System.ComponentModel.TypeConverter(typeof(CssTypeConverter))]
        public string Stylesheet
        {
            get
            {
                return _cssfile;
            }
            set
            {
                _cssfile = value;
            }
        }
        #endregion

        #region Property - FlagText
        [System.ComponentModel.DefaultValue("Flag")]
        [System.Web.UI.WebControls.WebParts.Personalizable()]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Determines the text that will be shown to allow flagging. FlagImage overrides this value.")]
        public string FlagText
        {
            get
            {
                return _flagtext;
            }
            set
            {
                // Assigning the same text again is ignored; a change marks the part dirty before
                // the new value is stored, so the next Fill rebuilds.
                if (_flagtext != value)
                {
                    SetDirty();
                    _flagtext = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region Property - FlagImage
        [System.ComponentModel.DefaultValue("")]
        [System.Web.UI.WebControls.WebParts.Personalizable()]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Determines the image that will be shown to allow flagging. This overrides the FlagText value.")]
        public string FlagImage
        {
            get
            {
                return _flagimg;
            }
            set
            {
                if (_flagimg != value)
                {
                    SetDirty();
                    _flagimg = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region Property - DisplayXslt
        [System.ComponentModel.DefaultValue("Dropdown with Comments")]
        [System.Web.UI.WebControls.WebParts.Personalizable()]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Determines how information is displayed on the page. Enter the path to the XSL file. It can be relative or absolute.")]
        [System.ComponentModel.TypeConverter(typeof(XsltContentFlaggingTypeConverter))]
        public override string DisplayXslt
        {
            get
            {
                return base.DisplayXslt;
            }
            set
            {
                // Besides the general dirty flag, DisplayXsltDirty records that the XSLT choice
                // itself changed.
                if (base.DisplayXslt != value)
                {
                    SetDirty();
                    this.DisplayXsltDirty = true;
                    base.DisplayXslt = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region Property - DefaultContentID
        [System.ComponentModel.DefaultValue(0)]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Gets or sets the default content ID for this control. This is the content ID that will be flagged if the DynamicParameter does not get a value. (e.g. index.aspx?id=2 will get the value 2 for a DynamicParameter of \"id\", and will use DefaultContentID otherwise.)")]
        [Editor(typeof(ContentFlaggingUITypeEditor), typeof(UITypeEditor))]
        public long DefaultContentID
        {
            get
            {
                return _DefaultContentID;
            }
            set
            {
                // Values rejected by IsValid are dropped silently, leaving the previous ID in
                // place.
                if ((value != _DefaultContentID) && IsValid(value))
                {
                    SetDirty();
                    _DefaultContentID = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion

        #region Property - DynamicType
        [System.ComponentModel.DefaultValue("None - Use Default")]
        [System.ComponentModel.Bindable(true)]
        [System.ComponentModel.Category("Jallavik")]
        [System.ComponentModel.Description("Gets or sets the Querystring parameter to read a content ID dynamically. To use the default content ID, leave blank.")]
        [System.ComponentModel.TypeConverter(typeof(DynamicContentIDTypeConverter))]
        public string DynamicParameter
        {
            get { return _DynamicParameter; }
            set
            {
                // CheckForSpecialChars runs before the value is stored; unlike the other setters,
                // this one does not mark the part dirty.
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }
        #endregion


        /// <summary>
        /// Re-evaluated on every read, so in dynamic mode each use goes back to the query string.
        /// </summary>
        protected long ContentID
        {
            get
            {
                return GetContentID();
            }
        }
        protected bool Static
        {
            get
            {
                //Use static mode
                DynamicContentIDTypeConverter dcidtp = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection col = new TypeConverter.StandardValuesCollection(dcidtp.GetStandardValues());
                // Index 1 of the DynamicContentIDTypeConverter list is "None - Use Default", so
                // static mode applies when the parameter is that entry or blank; for example "id"
                // selects dynamic mode.
                if (col[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                return false;
            }
        }

        /// <summary>
        /// Must be paired with ResetContentLanguage. With a non-zero LanguageID, the API's current
        /// language is saved in m_LangIDBak before being replaced. Otherwise the API keeps its
        /// language and apiSupport is brought in line with it.
        /// </summary>
        protected void SetContentLanguage()
        {
            if (LanguageID != 0)
            {
                this.m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }
        protected void ResetContentLanguage()
        {
            // Restores only when a backup was taken, so a part with LanguageID 0 leaves the API
            // language as SetContentLanguage found it.
            if (this.m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = this.m_LangIDBak;
            }
        }
        /// <summary>
        /// Design time and static mode both use DefaultContentID; only a run-time request with a
        /// dynamic parameter consults the query string.
        /// </summary>
        private long GetContentID()
        {
            //if in design time, use default
            if (DesignTime)
            {
                return DefaultContentID;
            }
            //Use static mode
            if (Static)
            {
                return DefaultContentID;
            }
            //Use dynamic mode
            else
            {
                return GetDynamicContentID();
            }
        }
        private long GetDynamicContentID()
        {
            try
            {
                // Example: with DynamicParameter "id", ?id=2 yields 2, and a missing id yields
                // DefaultContentID. With ?id=abc, Convert.ToInt64 throws, and the catch also turns
                // that into DefaultContentID.
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return DefaultContentID;
                }
            }
            catch
            {
                return DefaultContentID;
            }
        }


        protected void ReadAll()
        {

        }
        #region Overridden Functions and Methods

        protected override void OnInit(EventArgs e)
        {
            // DoInitFill is switched off before base initialisation, and the stylesheet link is
            // registered during init rather than at render.
            DoInitFill = false;
            RegisterCssTag();
            base.OnInit(e);
        }
        public override void Fill()
        {
            // GetMode must run before BuildOutput because it fills the URL, path, user and visitor
            // fields that the attributes and placeholders use. SetClean makes later calls do
            // nothing until a property change.
            if (Dirty && CallBackCheck())
            {
                GetMode();
                _FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// At run time the markup is embedded in a toolbar menu object tagged with the content ID
        /// and language, and any failure there falls back to the plain HTML. At design time the
        /// HTML is returned as is.
        /// </summary>
        public override string Wrap(string Html)
        {
            string returnVal;
            if (RunTime)
            {
                try
                {
                    Jallavik.Cms.ToolBar.EkWebMenu ews = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                    ews.MenuContent.Append(Html);
                    // The title is the request host and URL path followed by ClientID and ID,
                    // joined with no separators.
                    ews.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + ClientID + ID;
                    ews.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                    ews.DisplayType.DisplayType = ews.DisplayType.ContentFlagging;
                    ews.ObjectInformation.ObjectId = ContentID;
                    returnVal = ews.Render(false).ToString();
                }
                catch
                {
                    returnVal = Html;
                }
            }
            else
            {
                return Html;
            }
            return returnVal;
        }

        protected override void RenderContents(System.Web.UI.HtmlTextWriter writer)
        {
            try
            {
                // Records whether Text was empty before Fill, so text generated only for this
                // render can be cleared afterwards. BuildOutput runs only while Text is empty, so
                // clearing lets the next render build again.
                bool bTextEmpty = false;
                if (this.Text.Trim() == string.Empty)
                {
                    bTextEmpty = true;
                }
                Fill();
                // A hidden part, or one whose output is empty, gets the DesignTimeParse
                // placeholder naming DefaultContentID instead.
                if (!(Hide) && this.Text.Trim().Length > 0)
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("ContentFlagging[ID=" + DefaultContentID + "]"));
                }
                if (bTextEmpty == true)
                {
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Any failure while filling or rendering writes ErrorNotice and keeps the
                // exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }


        protected override void BuildOutput()
        {
            // Output is built only when Text is empty; existing text is left as it is.
            if (this.Text.Trim() == string.Empty)
            {
                try
                {
                    if (!DesignTime)
                    {
                        // The language is switched first so the flagging call below runs under
                        // LanguageID.
                        SetContentLanguage();

                        string lowerDisplayXslt = this.DisplayXslt.ToLower();
                        // The xslt attribute is set only for the built-in "Dropdown with Comments"
                        // choice, compared case-insensitively. For any other value, Text is
                        // replaced by GetDisplayString after the flagging call.
                        if (lowerDisplayXslt == "dropdown with comments")
                        {
                            if (!calCustom["xslt"].DoesAtrributeExist)
                            {
                                calCustom.Add("xslt");
                            }
                            calCustom["xslt"].Value = this.DisplayXslt;
                        }
                    }
                    else
                    {
                        if (this.DisplayXslt.ToLower() == "dropdown with comments")
                        {
                            if (!calCustom["xslt"].DoesAtrributeExist)
                            {
                                calCustom.Add("xslt");
                            }
                            calCustom["xslt"].Value = this.DisplayXslt;
                        }
                    }

                    // The remaining attributes are refreshed on every build: the user and visitor
                    // from GetMode, the part's language, and the flag text and image.
                    if (!calCustom["userid"].DoesAtrributeExist)
                    {
                        calCustom.Add("userid");
                    }
                    calCustom["userid"].Value = _userid;

                    if (!calCustom["languageid"].DoesAtrributeExist)
                    {
                        calCustom.Add("languageid");
                    }
                    calCustom["languageid"].Value = this.LanguageID;

                    if (!calCustom["visitorid"].DoesAtrributeExist)
                    {
                        calCustom.Add("visitorid");
                    }
                    calCustom["visitorid"].Value = visitorid;

                    if (!calCustom["flagtext"].DoesAtrributeExist)
                    {
                        calCustom.Add("flagtext");
                    }
                    calCustom["flagtext"].Value = _flagtext;

                    if (!calCustom["flagimage"].DoesAtrributeExist)
                    {
                        calCustom.Add("flagimage");
                    }
                    calCustom["flagimage"].Value = _flagimg;

                    #region Check if form was submitted
                    // Posted fields are keyed by ClientID plus a suffix, so several parts on one
                    // page each read only their own fields. Rating and rating ID go through
                    // Convert.ToInt32, and a non-numeric post throws and ends in the general catch
                    // below.
                    if (FormSubmitted())
                    {
                        calCustom.Add("postback");
                        calCustom["postback"].Value = true;
                        if (this.Page.Request.Form[this.ClientID + "_rating"] != null)
                        {
                            calCustom.Add("rating");
                            calCustom["rating"].Value = Convert.ToInt32(this.Page.Request.Form[this.ClientID + "_rating"]);
                        }
                        if (this.Page.Request.Form[this.ClientID + "_ratingid"] != null)
                        {
                            calCustom.Add("ratingid");
                            calCustom["ratingid"].Value = Convert.ToInt32(this.Page.Request.Form[this.ClientID + "_ratingid"]);
                        }
                        if (this.Page.Request.Form[this.ClientID + "_actualValue"] != null)
                        {
                            calCustom.Add("review");
                            calCustom["review"].Value = this.Page.Request.Form[this.ClientID + "_actualValue"].ToString();
                        }
                    }
                    #endregion

                    // ContentID is read here, after all attributes are set, and the returned
                    // markup becomes Text.
                    Text = Connection.GetContentFlaggingString(ContentID, this.ClientID, _displaymode, _urlpath, _urlparams, ref calCustom);

                    if (!DesignTime)
                    {
                        try
                        {
                            string xmlData = "";
                            // Loading errors for the returned XML and XSL are swallowed, leaving
                            // _Doc and _XsltDoc as they were; blank strings are not loaded at all.
                            if (calCustom["xml"].DoesAtrributeExist)
                            {
                                xmlData = calCustom["xml"].Value.ToString();
                            }
                            if (xmlData.Trim().Length > 0)
                            {
                                _Doc.LoadXml(xmlData);
                            }
                        }
                        catch { }
                        try
                        {
                            string xslData = "";
                            if (calCustom["xsl"].DoesAtrributeExist)
                            {
                                xslData = calCustom["xsl"].Value.ToString();
                            }
                            if (xslData.Trim().Length > 0)
                            {
                                _XsltDoc.LoadXml(xslData);
                            }
                        }
                        catch { }
                        if (this.DisplayXslt.ToLower() != "dropdown with comments")
                        {
                            Text = GetDisplayString();
                        }

                        // A content ID of zero blanks the run-time output, so RenderContents falls
                        // back to its placeholder.
                        if (GetContentID() == 0)
                        {
                            Text = "";
                        }

                        // [[eklang]] gets the API's current language, which SetContentLanguage may
                        // have switched, or Connection.LanguageID when there is no API.
                        // ResetContentLanguage then restores the earlier language.
                        if (Connection.api != null)
                        {
                            Text = Text.Replace("[[eklang]]", (Connection.api.ContentLanguage).ToString());
                        }
                        else
                        {
                            Text = Text.Replace("[[eklang]]", Connection.LanguageID.ToString());
                        }
                        ResetContentLanguage();
                    }
                    else if (DesignTime)
                    {
                        if (this.DisplayXslt.ToLower() != "dropdown with comments")
                        {
                            Text = GetDisplayString();
                        }
                    }

                    // These placeholders are replaced in both modes, with ContentID evaluated
                    // again here; [[authreq]] becomes "True" or "False".
                    Text = Text.Replace("[[ekcontentid]]", ContentID.ToString());
                    Text = Text.Replace("[[ekkey]]", this.ClientID);
                    Text = Text.Replace("[[ekapppath]]", _applpath);
                    Text = Text.Replace("[[ekimgpath]]", _imgpath);

                    Text = Text.Replace("[[authreq]]", _authreq.ToString());
                }
                catch (WsDneException)
                {
                    Text = DesignTimeParse("ContentFlagging[ID=" + DefaultContentID + "]");
                }
                catch (NullReferenceException)
                {
                    Text = DesignTimeParse("ContentFlagging[ID=" + DefaultContentID + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse("ContentFlagging[ID=" + DefaultContentID + "] - error occured");
                    _Error = ex.ToString();
                }
            }
        }
        public override string ToString()
        {
            // With WrapMe set the toolbar wrapping from Wrap applies, so at run time ToString can
            // return more than Text.
            if (WrapMe)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }

        protected override void CreateXml()
        {
            // Builds the XML only while _Doc is empty. Fill may do nothing if the part is clean,
            // in which case the xml entry from the last build is reused. A missing xml entry
            // leaves an empty string, which LoadXml rejects, and that error is kept in _Error.
            if (_Doc.InnerXml == "")
            {
                Fill();
                    try
                    {
                        string xmlData = "";
                        if (calCustom["xml"].DoesAtrributeExist)
                        {
                            xmlData = calCustom["xml"].Value.ToString();
                        }
                        _Doc.LoadXml(xmlData);
                    }
                    catch (Exception ex)
                    {
                        _Error = ex.ToString();
                    }
            }
        }
        #endregion
        #region Helpers
        public override System.Xml.XmlDocument XmlDoc
        {
            // Reading triggers CreateXml, so the first read may run a full Fill; assigning marks
            // the part dirty.
            get
            {
                CreateXml();
                return _Doc;
            }
            set
            {
                this.SetDirty();
                _Doc = value;
            }
        }
        private void GetMode()
        {
            // Run time only: gathers the request URL, query string, application and image paths,
            // and the current user for later attributes and placeholders.
            if (!DesignTime)
            {
                _urlpath = Context.Request.ServerVariables["URL"];
                _urlparams = Context.Request.QueryString;

                _applpath = Connection.api.ApplicationPath;
                _imgpath = Connection.api.AppImgPath;

                _userid = Connection.UserID();

                if (this.Page.Request.QueryString["orderby"] != null)
                {
                    _orderby = this.Page.Request.QueryString["orderby"].ToString();
                }

                // An existing cookie or a postback reuses the cookie value. On a postback without
                // the cookie, reading Value throws, and the visitor ID becomes empty rather than a
                // new one.
                if (this.Page.Request.Cookies["ekContentRatingID"] != null || this.Page.IsPostBack)
                {
                    try
                    {
                        visitorid = this.Page.Request.Cookies["ekContentRatingID"].Value;
                    }
                    catch
                    {
                        visitorid = string.Empty;
                    }
                }
                else
                {
                    // A first visit gets a fresh GUID without dashes, 32 hexadecimal characters.
                    // It is stored in a cookie that is HttpOnly when the request information asks
                    // for it, and whose expiry is DateTime.MaxValue.
                    visitorid = Guid.NewGuid().ToString().Replace("-", "");
                    if(ObjectFactory.GetRequestInfoProvider().GetRequestInformation().HttpOnly)
                    {
                        this.Page.Response.Cookies.Add(new System.Web.HttpCookie("ekContentRatingID", visitorid) { HttpOnly = true });
                    }
                    else
                    {
                        this.Page.Response.Cookies.Add(new System.Web.HttpCookie("ekContentRatingID", visitorid));
                    }
                    this.Page.Response.Cookies["ekContentRatingID"].Expires = DateTime.MaxValue;
                }
            }
            // Display mode is "search" only for ?g=search in any letter case; every other case,
            // including design time, uses an empty mode.
            if (!DesignTime)
            {
                if (this.Page.Request.QueryString["g"] != null)
                {
                    string grs = this.Page.Request.QueryString["g"].ToString().ToLower();
                    if (grs == "search")
                    {
                        _displaymode = "search";
                    }
                    else
                    {
                        _displaymode = "";
                    }
                }
                else
                {
                    _displaymode = "";
                }
            }
            else
            {
                _displaymode = "";
            }
        }
        private bool FormSubmitted()
        {
            bool returnValue = false;
            // True only on a postback carrying a non-empty ClientID_wasSubmitted field, so other
            // postbacks on the page do not count as a submission for this part.
            if ((this.Page.IsPostBack) && (this.Page.Request.Form[this.ClientID + "_wasSubmitted"] != null) && (this.Page.Request.Form[this.ClientID + "_wasSubmitted"].ToString() != ""))
            {
                returnValue = true;
            }
            return returnValue;
        }

        protected void RegisterCssTag()
        {
            // Nothing is registered at design time or when Stylesheet is exactly "None", a
            // case-sensitive match. "Use Default" in any case keeps the managed browser stylesheet
            // under the application path. Any other value is resolved with ResolveUrl, so "~/"
            // paths map to the application root.
            if ((RunTime) && (Stylesheet != "None"))
            {
                System.Web.UI.HtmlControls.HtmlLink stylesheet = new System.Web.UI.HtmlControls.HtmlLink();
                string stylePath = Connection.api.ApplicationPath + this.GetEnumDesc(Jallavik.Cms.API.Css.ManagedStyleSheet.Browser);
                string title = Jallavik.Cms.API.Css.ManagedStyleSheet.Browser.ToString();
                if (Stylesheet.ToLower() != "use default")
                {
                    stylePath = ResolveUrl(Stylesheet);
                }
                RegisterStylesheet(stylePath, title);
            }
        }
        #endregion
    }

    /// <summary>
    /// Design-time editor for DefaultContentID, opened as a modal dialog whenever the grid supplies
    /// an instance.
    /// </summary>
    public class ContentFlaggingUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            if (context != null && context.Instance != null)
            {
                return UITypeEditorEditStyle.Modal;
            }
            return base.GetEditStyle(context);
        }

        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
        {
            if ((context != null) && (provider != null))
            {
                if (context.Instance != null)
                {
                    // The instance is cast directly, so this editor works only on ContentFlagging
                    // parts; any other type throws InvalidCastException.
                    ContentFlagging cff = (ContentFlagging)context.Instance;
                    // Opens the dialog in the part's language, or 1033 when it has none, listing
                    // content in the default display type.
                    int iLangType = 1033;
                    if (cff.LanguageID != 0)
                    {
                        iLangType = cff.LanguageID;
                    }
                    CmsExplorer cms = new CmsExplorer(DisplayType.Default, value, iLangType);

                    if (cms.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        long iResult = cms.GetSelectedID();
                        // A zero selection keeps the current ID. The language is written back only
                        // when the dialog returns a positive language and the part already had
                        // one; otherwise Language is set to 0. Example: LanguageID 0 with a dialog
                        // language of 5 ends as Language 0.
                        if (iResult != 0)
                        {
                            value = iResult;
                        }
                        int langID = cms.LanguageID;
                        if (langID > 0 && cff.LanguageID != 0)
                        {
                            cff.LanguageID = langID;
                        }
                        else
                        {
                            cff.Language = 0;
                        }
                    }
                    // Disposed after every ShowDialog call, whatever the result.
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
