/*
 * Renders a community group's profile as an ASP.NET server control and supplies the designer
 * helpers its properties use. Fill first checks the feature license. When the control is dirty, it
 * runs GetMode to capture request paths, ReadAll to load the group through
 * Connection.GetGroupString into the shared calCustom attribute list, and BuildOutput to turn the
 * returned HTML, or an XSLT transform, into base.Text. RenderContents, the Text getter and
 * CreateXml all drive Fill, and text built only for a render is cleared afterwards so the next
 * render builds it again. The group ID comes from DefaultGroupID or, when DynamicParameter names a
 * query-string key, from the URL, while GroupUITypeEditor and the two type converters supply
 * property-grid editing.
 */
using System;
using System.ComponentModel;
using System.Collections.Specialized;
using System.Drawing.Design;
using System.Web.UI;
using System.Web.UI.WebControls;
using System.Web.UI.WebControls.WebParts;
using System.Web.UI.HtmlControls;
using System.Xml;
using Jallavik.Cms.Common;
using Jallavik.Cms;

namespace Jallavik.Cms.Controls
{
    /// <summary>
    /// A server control that creates Community Group profile content for display
    /// within an Web page.
    /// </summary>
    [DefaultProperty("DefaultGroupID"), ToolboxData("<{0}:CommunityGroupProfile runat=server></{0}:CommunityGroupProfile>")]
    public class CommunityGroupProfile : EkXsltWebPart
    {
        /// <summary>
        /// The group chosen in the designer. GetGroupID returns it at design time and when the
        /// control is static, and it is the fallback for a missing or unparsable URL value.
        /// </summary>
        private long _groupid;
        /// <summary>
        /// The current user's ID, captured by GetMode on runtime fills only.
        /// </summary>
        private long _userid;
        /// <summary>
        /// The language saved by SetContentLanguage before it overrides the API language.
        /// ResetContentLanguage restores it only when it is non-zero, so 0 means nothing was saved.
        /// </summary>
        private int m_LangIDBak = 0;

        private EkWebControl.ItemLinkTargets _itemLinkTarget;
        private EkWebControl.ItemLinkTargets _tagTemplateTarget;
        /// <summary>
        /// Group data taken from the "communitygroup" attribute after ReadAll. While it is null,
        /// ReadAll calls the service, and reading EkItem triggers a read.
        /// </summary>
        protected Jallavik.Cms.CommunityGroupData _cgroup;
        private string _cssfile = "";
        /// <summary>
        /// Name used in placeholder text such as "CommunityGroupProfile[CommunityGroupID=5]", which
        /// is shown when nothing could be rendered.
        /// </summary>
        protected string _controlname = "CommunityGroupProfile";
        private string _DynamicParameter = "";

        private bool WrapMe = true;
        /// <summary>
        /// Attribute bag passed by reference to Connection.GetGroupString. ReadAll puts display
        /// settings into it, and reads the call's results (xml, xsl, blogids, forumids,
        /// communitygroup) back out of it; CreateXml reads it later as well.
        /// </summary>
        private Jallavik.Cms.CustomAttributeList calCustom = new Jallavik.Cms.CustomAttributeList();
        /// <summary>
        /// Display mode sent to GetGroupString; GetMode blanks it at design time.
        /// </summary>
        private string _displaymode = "group";
        /// <summary>
        /// The request URL path and query string, captured by GetMode and passed on to
        /// GetGroupString.
        /// </summary>
        private string _urlpath = "";
        private NameValueCollection _urlparams = new NameValueCollection();
        /// <summary>
        /// Application and image paths that replace the [[ekapppath]] and [[ekimgpath]] tokens.
        /// They stay empty at design time because GetMode sets them only at runtime.
        /// </summary>
        private string _applpath = "";
        private string _imgpath = "";
        private string _itemlink = "";
        private string _tagTemplate = "";
        /// <summary>
        /// Blog and forum IDs of the group, copied from the "blogids" and "forumids" attributes;
        /// both start as empty arrays.
        /// </summary>
        protected int[] _cgroupblogs = new int[0];
        protected int[] _cgroupforums = new int[0];
        /// <summary>
        /// Raw HTML returned by GetGroupString. BuildOutput uses it as the text when the default
        /// XSLT is selected.
        /// </summary>
        protected string groupProfileText = "";

        /// <summary>
        /// Enumerated value that defines the various display modes for the control.
        /// </summary>
        public enum GroupDisplayMode
        {
            /// <summary>
            /// For community group display
            /// </summary>
            group,
            /// <summary>
            /// For community group user display
            /// </summary>
            users,
            /// <summary>
            /// For Community group edit.
            /// </summary>
            edit
        }

        /// <summary>
        /// Constructor. Sets the initial control values.
        /// </summary>
        public CommunityGroupProfile()
            : base()
        {
            // Goes through the overriding DisplayXslt setter, which marks the control dirty and
            // refreshes the designer only if the value differs from what the base class holds.
            base.DisplayXslt = "Default";
            _cssfile = "Use Default";
        }


        /// <summary>
        /// The CSS for the control: 'Use Default', 'None', or a path to a custom CSS file.
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("Use Default")]
        [TypeConverter(typeof(CssTypeConverter))]
        [Description("Sets the Css for the control.  Select either 'Use Default', 'None', or enter a path to a custom Css file.")]
        [Personalizable]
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

        /// <summary>
        /// The target attribute of the group admin links (Open in New window, Open in same window, popup, etc.)
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the group admin links.")]
        public EkWebControl.ItemLinkTargets GroupAdminLinkTarget
        {
            get
            {
                return _itemLinkTarget;
            }
            set
            {
                _itemLinkTarget = value;
            }
        }

        /// <summary>
        /// The link used for group admin link. {0} is substituted with the group ID and {1} is substituted with the group displayname.
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("Use QuickLink")]
        [Description("The group admin link. {0} is the group admin ID and {1} is the group admin displayname.")]
        [TypeConverter(typeof(FavoriteLinkConverter))]
        public string GroupAdminLink
        {
            get
            {
                return _itemlink;
            }
            set
            {
                _itemlink = value;
            }
        }

        /// <summary>
        /// The target attribute of the group tag links (Open in New window, Open in same window, popup, etc.)
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue(EkWebControl.ItemLinkTargets._self)]
        [Description("The target attribute of the group tag links (_blank, _self, _parent or _top), to select opening in the same window, a popup, etc.")]
        public EkWebControl.ItemLinkTargets TagTemplateTarget
        {
            get
            {
                return _tagTemplateTarget;
            }
            set
            {
                _tagTemplateTarget = value;
                // Marks the control dirty so the next Fill rebuilds the output with the new
                // target.
                SetDirty();
            }
        }

        /// <summary>
        /// The template to open and run a community search when a group tag is clicked (example: CommunitySearch.aspx).
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [DefaultValue("")]
        [Description("The template to open and run a community search, when a tag is clicked (example: CommunitySearch.aspx).")]
        [TypeConverter(typeof(FavoriteLinkConverter))]
        public string TagTemplate
        {
            get
            {
                return _tagTemplate;
            }
            set
            {
                _tagTemplate = value;
                // Forces the next Fill to regenerate, so the new template reaches the
                // "tagtemplate" attribute sent to the service.
                SetDirty();
            }
        }

        /// <summary>
        /// The Style sheet that is used to format the Display options: Default, or a path
        /// to a custom XSLT.
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(XsltGroupTypeConverter))]
        [DefaultValue("Default")]
        [Personalizable]
        [Description("The Xslt to use to render the control (optional)")]
        public override string DisplayXslt
        {
            get
            {
                return _displayXsltValue;
            }
            set
            {
                // Assigning the same value does nothing, so setting it again does not force a
                // rebuild.
                if (_displayXsltValue != value)
                {
                    this.SetDirty();
                    DisplayXsltDirty = true;
                    _displayXsltValue = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The ID for the group that is used
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(GroupUITypeEditor))]
        [Description("The ID for the group that is used")]
        [DefaultValue(0)]
        public long DefaultGroupID
        {
            get
            {
                return _groupid;
            }
            set
            {
                // As with DisplayXslt, only a real change marks the control dirty and re-runs the
                // design-time fill for the new group.
                if (_groupid != value)
                {
                    this.SetDirty();
                    _groupid = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This property holds the Jallavik CommunityGroupData object with the information
        /// about the chosen community group
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(GroupUITypeEditor))]
        [Description("The CommunityGroupData Object.")]
        [Browsable(false)]
        public Jallavik.Cms.CommunityGroupData EkItem
        {
            get
            {
                // The first access runs ReadAll. The result can still be null, for example at
                // design time, where ReadAll does not read the "communitygroup" attribute, or when
                // text was already set and ReadAll did nothing.
                if (_cgroup == null)
                    ReadAll();
                return _cgroup;
            }
        }


        /// <summary>
        /// The name of the URL parameter that holds the group ID
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [TypeConverter(typeof(DynamicContentIDTypeConverter))]
        [Description("To make this group control dynamic, select id. When you do, this server control is attached to the community group passed as a URL parameter.")]
        [DefaultValue("None - Use Default")]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }

        /// <summary>
        /// Allows a developer to treat the server control as a Label, taking information 
        /// from the Control and painting it on top of the Control for display. 
        /// Leave blank for default display.
        /// </summary>
        [Category("Jallavik")]
        [Bindable(true)]
        [Description("Allows a developer to treat the server control as a Label, taking information "
        + " from the Control and painting it on top of the Control for display. Leave blank for default display.")]
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        [Browsable(false)]
        [DefaultValue("")]
        public new virtual string Text
        {
            get
            {
                // Reading Text builds the output first, so a caller gets the generated HTML rather
                // than an empty string.
                Fill();
                return base.Text;
            }
            set
            {
                // A null assignment reaches the base as an empty string, which ReadAll,
                // BuildOutput and RenderContents treat as not yet built.
                if (value == null)
                    value = string.Empty;
                base.Text = value;
            }
        }

        /// <summary>
        /// The group ID in use, either the default one or the one passed in the URL.
        /// </summary>
        protected long GroupID
        {
            get
            {
                // Resolved on every read, so a static control returns DefaultGroupID and a dynamic
                // one reads the query string again.
                return GetGroupID();
            }
        }

        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection values = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
                // The control is static when DynamicParameter is blank or equals the second
                // standard value of DynamicContentIDTypeConverter. Any other value is used as a
                // query-string key by GetDynamicGroupID.
                if ((values[1].ToString() == DynamicParameter.Trim()) || (DynamicParameter.Trim() == string.Empty))
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        protected void SetContentLanguage()
        {
            // A non-zero LanguageID replaces the API's content language after the old value is
            // saved in m_LangIDBak. Otherwise the current language is copied onto apiSupport.
            if (this.LanguageID != 0)
            {
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = this.LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        protected void ResetContentLanguage()
        {
            // Restores the language only when SetContentLanguage saved one, so call it after
            // SetContentLanguage.
            if (m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = m_LangIDBak;
            }
        }

        private long GetGroupID()
        {
            // Design time has no request to read, so it always uses the configured group.
            if (DesignTime)
            {
                return DefaultGroupID;
            }
            if (Static)
            {
                return DefaultGroupID;
            }
            else
            {
                return GetDynamicGroupID();
            }
        }

        private long GetDynamicGroupID()
        {
            try
            {
                // Example with DynamicParameter "id": "?id=42" gives 42 and a missing key gives
                // DefaultGroupID. "?id=abc" makes Convert.ToInt64 throw, and the catch turns that
                // into DefaultGroupID.
                if (this.Page.Request.QueryString[DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return DefaultGroupID;
                }
            }
            catch
            {
                return DefaultGroupID;
            }
        }

        protected override void OnInit(EventArgs e)
        {
            DoInitFill = false;
            this.RegisterJQueryScript();
            this.RegisterThickBoxScript();
            this.RegisterThickBoxCSS();
            // Registers the stylesheet chosen by Stylesheet; RegisterCssTag does this only at
            // runtime.
            this.RegisterCssTag();
            // Callbacks skip script registration, and the hidden field below is added only on the
            // first request, not on postbacks.
            if (this.RunTime && this.Page.IsCallback == false)
            {
                //add ajax javascript functions to the page
                Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

                //add id of hidden field that holds redirect url until control is fully loaded
                if (!Page.IsPostBack)
                {
                    // Appends a hidden input to the form with element ID
                    // Ek_GroupEditRedirectUrlValue, holding the HTML-encoded URL of the current
                    // request.
                    Jallavik.Cms.API.JS.RegisterJSBlock(this, "$jallavik(\"form\").append('<input type=\"hidden\" id=\"Ek_GroupEditRedirectUrlValue\" value=\"" + Jallavik.Cms.Common.EkFunctions.HtmlEncode(this.Context.Request.Url.ToString()) + "\" />');", "Ek_GroupEditRedirectUrl");
                }
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Reads the group profile together with its XML and XSLT.
        /// </summary>
        protected void ReadAll()
        {
            // Does nothing if text already exists, whether a caller set it through Text or an
            // earlier fill or failure left it there.
            if (base.Text.Trim() == string.Empty)
            {
                try
                {
                    if (DesignTime == false)
                    {
                        string appPath = Connection.api.AppPath;
                        string xslt = DisplayXslt.ToLower();
                        // Only the default XSLT is passed to the service. A custom path is applied
                        // later by BuildOutput through GetDisplayString.
                        if (xslt == "default")
                        {
                            if (calCustom["xslt"].DoesAtrributeExist == false)
                            {
                                calCustom.Add("xslt");
                            }
                            calCustom["xslt"].Value = DisplayXslt;
                        }
                    }
                    else
                    {
                        if (DisplayXslt.ToLower() == "default")
                        {
                            if (calCustom["xslt"].DoesAtrributeExist == false)
                            {
                                calCustom.Add("xslt");
                            }
                            calCustom["xslt"].Value = DisplayXslt;
                        }
                    }

                    // A postback that carries this control's "_wasSubmitted" field adds a
                    // "postback" attribute set to true.
                    if (FormSubmitted())
                    {
                        calCustom.Add("postback");
                        calCustom["postback"].Value = true;
                    }
                    // Each setting is added only if missing and then overwritten, so repeated
                    // reads update the same attributes instead of adding new ones.
                    if (calCustom["linktarget"].DoesAtrributeExist == false)
                    {
                        calCustom.Add("linktarget");
                    }
                    // Sends the enum member's name, such as "_self", not its numeric value.
                    calCustom["linktarget"].Value = Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _itemLinkTarget);
                    if (calCustom["link"].DoesAtrributeExist == false)
                    {
                        calCustom.Add("link");
                    }
                    calCustom["link"].Value = _itemlink;
                    if (calCustom["tagtemplatetarget"].DoesAtrributeExist == false)
                    {
                        calCustom.Add("tagtemplatetarget");
                    }
                    calCustom["tagtemplatetarget"].Value = Enum.GetName(typeof(EkWebControl.ItemLinkTargets), _tagTemplateTarget);
                    if (calCustom["tagtemplate"].DoesAtrributeExist == false)
                    {
                        calCustom.Add("tagtemplate");
                    }
                    calCustom["tagtemplate"].Value = _tagTemplate;
                    if (calCustom["designtime"].DoesAtrributeExist == false)
                    {
                        calCustom.Add("designtime");
                    }
                    calCustom["designtime"].Value = DesignTime;
                    // The service is called only while no group data is held. Once _cgroup is set,
                    // later reads reuse the attributes already in calCustom.
                    if (_cgroup == null)
                    {
                        // calCustom is passed by reference, so the call can read the settings
                        // above and return the xml, xsl, IDs and group object in it.
                        groupProfileText = Connection.GetGroupString(GetGroupID(), this.ClientID, _displaymode, _urlpath, _urlparams, ref calCustom);
                    }
                    if (!DesignTime)
                    {
                        // Each load has its own empty catch, so bad XML or XSLT leaves the
                        // document unchanged without stopping the rest of the read.
                        try
                        {
                            string sXml = "";
                            if (calCustom["xml"].DoesAtrributeExist)
                            {
                                sXml = calCustom["xml"].Value.ToString();
                            }

                            // An empty string is skipped because LoadXml would reject it.
                            if (sXml.Trim().Length > 0)
                            {
                                this._Doc.LoadXml(sXml);
                            }
                        }
                        catch { }

                        try
                        {
                            string sXsl = "";
                            if (calCustom["xsl"].DoesAtrributeExist)
                            {
                                sXsl = calCustom["xsl"].Value.ToString();
                            }
                            if (sXsl.Trim().Length > 0)
                            {
                                this._XsltDoc.LoadXml(sXsl);
                            }
                        }
                        catch { }

                        // The casts expect an int array and a CommunityGroupData. Any other type
                        // throws InvalidCastException, which the general handler below catches.
                        if (calCustom["blogids"].DoesAtrributeExist)
                        {
                            _cgroupblogs = (int[])calCustom["blogids"].Value;
                        }
                        if (calCustom["forumids"].DoesAtrributeExist)
                        {
                            _cgroupforums = (int[])calCustom["forumids"].Value;
                        }
                        if (calCustom["communitygroup"].DoesAtrributeExist)
                        {
                            _cgroup = (CommunityGroupData)calCustom["communitygroup"].Value;
                        }
                    }
                    // Replaces the tokens in any text already present. The same replacements run
                    // again in BuildOutput after the HTML is copied in.
                    base.Text = base.Text.Replace("[[ekkey]]", ClientID);
                    base.Text = base.Text.Replace("[[ekapppath]]", _applpath);
                    base.Text = base.Text.Replace("[[ekimgpath]]", _imgpath);
                }
                catch (WsDneException)
                {
                    // The placeholder makes base.Text non-empty, so BuildOutput and later ReadAll
                    // calls leave it in place.
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "]");
                }
                catch (NullReferenceException)
                {
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "]");
                }
                catch (Exception e)
                {
                    // Any other failure also keeps the full exception text in _Error.
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "] - error occured");
                    _Error = e.ToString();
                }
            }
        }


        /// <summary>
        /// Fill - This executes BuildOutput() if the control is fully initialized.
        /// Force generation from datasource
        /// </summary>
        public override void Fill()
        {
            // Without the Personalization feature, the message is shown in the designer or stored
            // in _Error at runtime, and Dirty is cleared so nothing is built.
            if (!Connection.IsFeatureEnable(Jallavik.Cms.DataIO.LicenseManager.Feature.Personalization, this.RunTime))
            {
                #region Message
                if (this.DesignTime)
                    base.Text = string.Format(Connection.GetMessage("feature locked error"));
                else
                    _Error = string.Format(Connection.GetMessage("feature locked error"));
                #endregion
                Dirty = false;
                return;
            }

            // Order matters. GetMode fills the paths and query string that ReadAll sends to the
            // service, ReadAll fills groupProfileText and the documents, BuildOutput turns them
            // into text, and SetClean stops a repeat.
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
        /// Wrap - A virtual method that can be overidden.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {
            // Returns the HTML unchanged. A subclass can override it to add markup, which
            // RenderContents and ToString both apply.
            return Html;
        }

        /// <summary>
        /// Renders the inner contents to the webpage.
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool ClearTextAfterRender = false;
                // Text a caller set before rendering is kept. Text built only for this render is
                // cleared after writing, so the next render builds it again.
                if (base.Text.Trim() == String.Empty)
                    ClearTextAfterRender = true;
                Fill();
                // A hidden control or an empty result writes the DesignTimeParse placeholder
                // instead.
                if ((Hide == false) && (base.Text.Trim().Length > 0))
                {
                    writer.Write(Wrap(base.Text));
                }
                else
                {
                    writer.Write(DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID.ToString() + "]"));
                }
                if (ClearTextAfterRender)
                    ClearText();


                // Called after the text is written, so anything the base renders follows it.
                base.RenderContents(writer);
            }
            catch (Exception e)
            {
                // Any render failure writes the error notice into the page instead of ending the
                // request; the exception text is kept in _Error.
                writer.Write(ErrorNotice);
                _Error = e.ToString();
            }
        }

        /// <summary>
        /// Builds the display text from the group profile.
        /// </summary>
        protected override void BuildOutput()
        {
            // Text that is already present, including placeholder text left by a ReadAll failure,
            // is left as it is.
            if (base.Text.Trim() == String.Empty)
            {
                try
                {
                    // Starts from the service's HTML. A non-default DisplayXslt, compared without
                    // regard to case, replaces it with GetDisplayString's result, both at runtime
                    // and at design time.
                    base.Text = groupProfileText;
                    if (!DesignTime)
                    {
                        if (DisplayXslt.ToLower() != "default")
                        {
                            base.Text = GetDisplayString();
                        }
                    }
                    else
                    {
                        if (DesignTime && DisplayXslt.ToLower() != "default")
                        {
                            base.Text = GetDisplayString();
                        }
                    }
                    // Example: with ClientID "grp1", "[[ekkey]]_tabs" becomes "grp1_tabs". The
                    // path tokens take the values GetMode captured.
                    base.Text = base.Text.Replace("[[ekkey]]", ClientID);
                    base.Text = base.Text.Replace("[[ekapppath]]", _applpath);
                    base.Text = base.Text.Replace("[[ekimgpath]]", _imgpath);
                }
                catch (WsDneException)
                {
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "]");
                }
                catch (NullReferenceException)
                {
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "]");
                }
                catch (Exception e)
                {
                    base.Text = DesignTimeParse(_controlname + "[CommunityGroupID=" + DefaultGroupID + "] - error occured");
                    _Error = e.ToString();
                }
            }
        }

        /// <summary>
        /// Return the HTML
        /// </summary>
        /// <returns>string</returns>
        public override string ToString()
        {
            // Returns whatever text is held at this moment; unlike the Text getter, it does not
            // call Fill first.
            if (WrapMe)
            {
                return Wrap(base.Text);
            }
            else
            {
                return base.Text;
            }
        }

        /// <summary>
        /// Attaches the style sheet tag to the page, so that the control can read
        /// its CSS
        /// </summary>
        protected void RegisterCssTag()
        {
            if (RunTime)
            {
                // Runs only at runtime, passing the Stylesheet setting together with the path of
                // csslib/communitygroup.css under the application path.
                this.RegisterCSS(Stylesheet, "communitygroup", Connection.GetApplicationPath() + "csslib/communitygroup.css");
            }
        }


        /// <summary>
        /// Loads the group XML into the document.
        /// </summary>
        protected override void CreateXml()
        {
            // Runs only while the document is empty, since ReadAll may already have loaded it.
            // Otherwise the XML comes from the "xml" attribute that Fill left in calCustom.
            if (_Doc.InnerXml == "")
            {
                Fill();
                try
                {
                    string sXml = "";
                    if (calCustom["xml"].DoesAtrributeExist)
                    {
                        sXml = calCustom["xml"].Value.ToString();
                    }
                    // A missing attribute leaves sXml empty; LoadXml then throws, and the
                    // exception is recorded in _Error.
                    _Doc.LoadXml(sXml);
                }
                catch (Exception e)
                {
                    _Error = e.ToString();
                }
            }
        }


        /// <summary>
        /// Stores the XML that has or will be created in the CreateXml routine
        /// </summary>
        public override System.Xml.XmlDocument XmlDoc
        {
            get
            {
                // At design time, empty.xml is loaded from the application path when the document
                // has no content. At runtime the getter builds the document through CreateXml.
                if (DesignTime)
                {
                    if (_Doc.InnerXml.Trim().Length == 0)
                    {
                        _Doc.Load(Connection.GetApplicationPath() + "/empty.xml");
                    }
                }
                else
                {
                    CreateXml();
                }
                return _Doc;
            }
            set
            {
                // Assigning a document marks the control dirty so the next Fill regenerates.
                this.SetDirty();
                _Doc = value;
            }
        }

        private void GetMode()
        {
            if (!DesignTime)
            {
                // Request data is captured only at runtime. At design time the display mode is
                // cleared instead.
                _urlpath = Context.Request.ServerVariables["URL"];
                _urlparams = Context.Request.QueryString;
                _applpath = Connection.api.ApplicationPath;
                _imgpath = Connection.api.AppImgPath;
                _userid = Connection.UserID();
            }
            else
            {
                _displaymode = "";
            }
        }
        #region Helpers
        private bool FormSubmitted()
        {
            bool returnValue = false;
            // Example: a control with ClientID "grp1" counts as submitted only on a postback whose
            // form carries a non-empty "grp1_wasSubmitted" field.
            if (((Page.IsPostBack == true) && (Page.Request.Form[ClientID + "_wasSubmitted"] != null)) && (Page.Request.Form[ClientID + "_wasSubmitted"].ToString() != ""))
            {
                returnValue = true;
            }
            return returnValue;
        }

        #endregion

    }
    #region GroupUITypeEditor

    /// <summary>
    /// UITypeEditor for group control group ID property
    /// Extended from UITypeEditor.
    /// </summary>
    public class GroupUITypeEditor : UITypeEditor
    {
        /// <summary>
        /// Determines the editor style for this type editor.
        /// </summary>
        /// <param name="context"></param>
        /// <returns></returns>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // The modal dialog is offered only when the grid is editing an actual control
            // instance.
            if ((context != null) && (context.Instance != null))
                return UITypeEditorEditStyle.Modal;
            else
                return base.GetEditStyle(context);
        }


        /// <summary>
        /// Opens a dialog box that allows the value to be modified.
        /// </summary>
        /// <param name="context">
        /// An <see cref="ITypeDescriptorContext"/> that can be used to gain
        /// additional context information.
        ///</param>
        /// <param name="provider">
        /// An <see cref="IServiceProvider"/> that this editor can use to obtain services.
        /// </param>
        ///<param name="value">The value to be edited.</param>
        /// <returns>
        /// The new value.
        /// </returns>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if ((context != null) && (provider != null))
            {
                if (context.Instance != null)
                {

                    // The instance is cast directly, so this editor expects to be attached to a
                    // CommunityGroupProfile.
                    CommunityGroupProfile groupProfile = (CommunityGroupProfile)context.Instance;
                    // Falls back to 1033 when the control has no LanguageID of its own.
                    int langId = 1033;
                    if (groupProfile.LanguageID != 0)
                    {
                        langId = groupProfile.LanguageID;
                    }
                    CmsExplorer cBroker = new CmsExplorer(DisplayType.Group, value, langId);
                    if (cBroker.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        long id = cBroker.GetSelectedID();
                        // A dialog result of 0 keeps the previously entered group ID.
                        if (id != 0)
                            value = id;
                        // The dialog's language is copied only when both it and the control have a
                        // language set. Otherwise the control's Language is reset to 0.
                        if (cBroker.LanguageID > 0 && groupProfile.LanguageID != 0)
                        {
                            groupProfile.LanguageID = cBroker.LanguageID;
                        }
                        else
                        {
                            groupProfile.Language = 0;
                        }
                    }
                    // Disposed after any result. A cancelled dialog returns the value unchanged.
                    cBroker.Dispose();

                    return value;
                }
                else
                    return value;
            }
            else
                return value;
        }



    }

    #endregion

    #region TypeConverters

    /// <summary>Ability to select type of XSLT for the control. 
    /// XSLT is either the Default XSLT or a user
    /// defined XSLT located in the Web directory.
    /// </summary>
    internal class XsltGroupTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// GetStandardValues - list the values that this property can get.
        /// </summary>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // These are suggestions only: the base converter is non-exclusive, so a typed XSLT
            // path is accepted too.
            string[] values = { "Default", "(Path To Custom Xslt)" };

            return new System.ComponentModel.TypeConverter.StandardValuesCollection(values);
        }
    }

    internal class CssTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// GetStandardValues - list the values that this property can get.  
        /// </summary>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            string[] values = null;
            if (context != null)
            {
                // The list depends on the lower-case type name of the edited control.
                // CommunityGroupProfile is not one of the named cases, so it gets a single empty
                // entry and the path must be typed in.
                switch (context.Instance.GetType().Name.ToLower())
                {
                    case "workspace":
                        values = new string[] { "None", "Use Default", "(Path To CSS Path)" };
                        break;
                    case "communitygroupmembers":
                        values = new string[] { "None", "Use Default", "(Path To CSS Path)" };
                        break;
                    case "messageboard":
                        values = new string[] { "None", "Use Default", "(Path To CSS Path)" };
                        break;
                    default:
                        values = new string[] { "" };
                        break;
                }
            }
            return new System.ComponentModel.TypeConverter.StandardValuesCollection(values);
        }
    }

    #endregion

}
