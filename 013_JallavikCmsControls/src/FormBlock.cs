/*
 * Renders a CMS form as a web control. It resolves the form ID from a fixed default or from
 * query-string parameters, then loads either a legacy form or a smart form through the Connection
 * APIs and converts between the two record shapes. It emits the form HTML together with client
 * validation and smart-form scripts. During Fill it sets the content language, calls LoadForm,
 * copies the result into a one-row dataset and chooses the post target, and BuildOutput then
 * produces Text, reading the cache when it is allowed. OnInit records the form ID for field
 * lookup, OnLoad hooks validation into the page form on first requests, and a hidden state field
 * around the form lets CheckForPostback tell whether a post belongs to this block.
 */
using System;
using System.ComponentModel;
using System.Data;
using System.Web.UI.WebControls;
using System.Web.UI.HtmlControls;
using System.Collections;
using System.Web.UI;
using System.Text;
using System.Drawing;
using System.Drawing.Design;
using Jallavik.Cms;
using Jallavik.Cms.Common;
using System.Web;
using Jallavik.Cms.Content;
using Jallavik.Cms.Commerce;
using Jallavik.Cms.Framework.UI;
using Jallavik.Cms.ToolBar;
using ContentResult = Jallavik.Cms.UI.CommonUI.ApiSupport.ContentResult;
using Microsoft.VisualBasic;

namespace Jallavik.Cms.Controls
{
	/// <summary>
	///		Summary description for Form Block.
	/// </summary>
    [DefaultProperty("DefaultFormID"), ToolboxData("<{0}:FormBlock runat=server></{0}:FormBlock>")]
    public class FormBlock : EkXsltWebPart, System.Collections.IEnumerator, System.Collections.IEnumerable, System.ComponentModel.IListSource, System.Web.UI.IDataSource
    {
        #region Declarations
        /// <summary>
        /// Form shown when no dynamic ID applies; GetFormID also falls back to it whenever a
        /// query-string lookup fails or yields zero.
        /// </summary>
        private long _DefaultFormID;
        private bool _IncludeTags;
        /// <summary>
        /// Form record in CMS content shape, set by LoadForm. CreateDataSet and Wrap read it, so a
        /// load must come before either of them.
        /// </summary>
        Jallavik.Cms.Common.ContentBase _Item;
        /// <summary>
        /// True when Text was already set before BuildOutput ran; RenderContents and ToString then
        /// pass Text through Wrap to add the editing toolbar.
        /// </summary>
        protected bool WrapMe = false;
        /// <summary>
        /// Set once Wrap has produced toolbar markup, so later Wrap calls return their input
        /// unchanged.
        /// </summary>
        bool Wrapped = false;
        /// <summary>
        /// Content language saved by SetContentLanguage before it switches to LanguageID; zero
        /// means there is nothing to restore.
        /// </summary>
        private int m_LangIDBak = 0;
        private System.Web.UI.HtmlControls.HtmlForm _FormControl;
        protected System.Collections.Specialized.NameValueCollection _FormPostBackData;
        protected System.Collections.Generic.List<FormFieldItem> m_Fields;
        /// <summary>
        /// Form ID the current m_Fields were built for; UpdateFields rebuilds the list only when
        /// this differs from m_ReqFieldsForFormID.
        /// </summary>
        private long m_FieldsForFormID = 0;
        /// <summary>
        /// Form ID whose fields are wanted, set in OnInit and by the DefaultFormID setter; zero
        /// makes UpdateFields drop the field list.
        /// </summary>
        private long m_ReqFieldsForFormID = 0;
        protected Jallavik.Cms.FormData _formdata;
        /// <summary>
        /// Non-null only when LoadForm fell back to LoadContent, so BuildOutput and
        /// AddValidationInstance treat a non-null value as meaning the form is a smart form.
        /// </summary>
        protected Jallavik.Cms.UI.CommonUI.ApiSupport.ContentResult _smartform;
        /// <summary>
        /// Dataset whose first table holds the single row built by CreateDataSet; every enumeration
        /// and binding member reads that table.
        /// </summary>
        private ContentItem _Item2 = new ContentItem();
        private long _StartingFolderID;
        private string _DynamicParameter = "";
        private string _FormName = string.Empty;
        private string m_strHtml = "";
        private string _action = string.Empty;
        /// <summary>
        /// Cache key built by IsCached; BuildOutput reads and writes the cache under it, so
        /// IsCached has to run first.
        /// </summary>
        protected string _identifier = "";
        /// <summary>
        /// Enumerator position; -1 means before the first row, as Reset and MoveNext expect.
        /// </summary>
        private int index = -1;
        /// <summary>
        /// Static key under which DataSourceChanged handlers are kept in the control's Events list.
        /// </summary>
        private static readonly object _OnDataSourceChanged = new object();
        #endregion

        #region Properties
        #region Wrapper Properties
        /// <summary>
        /// Form ID used in static mode and as the fallback for dynamic lookups.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        ParenthesizePropertyName(true),
        Editor(typeof(PollUITypeEditor), typeof(UITypeEditor)),
        DefaultValue(0),
        Description("The default ID of the Form Block to display."),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public long DefaultFormID
        {
            get { return _DefaultFormID; }
            set
            {
                // Assigning the current value does nothing, so there is no dirty flag and no
                // design refresh.
                if(value != _DefaultFormID)
                {
                    if (this.IsValid(value) == true)
                    {
                        // Clearing the summary makes CollectDesignTimeInformation rebuild it for
                        // the new ID. SetDirty makes the next Fill reload, and moving the
                        // requested fields ID makes UpdateFields fetch the new form's fields.
                        m_strHtml = "";
                        SetDirty();
                        _DefaultFormID = value;
                        m_ReqFieldsForFormID = _DefaultFormID;
                        DesignTimeFill();
                    }
                }
            }
        }

        /// <summary>
        /// A comma-separated value names several query-string keys, which GetFormParameter tries in
        /// order.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("None - Use Default"),
        TypeConverter(typeof(DynamicContentIDTypeConverter)),
        Description("Gets or sets the QueryString parameter to read a Form ID dynamically - Set to String.Empty if you wish to always display the default FormID (static.)"),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public string DynamicParameter
        {
            get
            {
                return (_DynamicParameter);
            }
            set
            {
                // The value goes through CheckForSpecialChars before it is stored.
                this.CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Set to true to have this Jallavik Form element to wrap its own Form tags around itself."),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public bool IncludeTags
        {
            get { return _IncludeTags; }
            set { _IncludeTags = value; }
        }

        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(true),
        Description("Ignored"),
        System.Web.UI.WebControls.WebParts.Personalizable,
        Obsolete("To remove form validation, use the editor.")
        ]
        public bool AddValidation
        {
            // The getter always returns true and the setter discards its value, so validation
            // cannot be switched off through this property.
            get { return true; }
            set { }
        }

        [
        Bindable(true),
        Browsable(false),
        Category("Jallavik"),
        Description("Set this value to the name of your main runat=server form."),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public string FormName
        {
            get
            {
                return ( _FormName );
            }
            set
            {
                _FormName = value;
            }
        }

        #region CacheInterval

        [
        Bindable(true),
        Category("Jallavik"),
        Description("Sets the amount of time the server control’s data is cached. " +
            "The default is 0 (zero). This is the amount of time, in seconds, " +
            "a control’s data is cached. For example, if you want to cache the " +
            "data for five minutes, you set the CacheInterval property to 300 (three hundred)."),
        DefaultValue(0),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public virtual double CacheInterval
        {
            set
            {
                // Assigns only when the value changes; BuildOutput passes the interval, in
                // seconds, to Cache.PutCache.
                if (base.Cache.CacheInterval != value)
                {
                    base.Cache.CacheInterval = value;
                }
            }
            get
            {
                return (base.Cache.CacheInterval);
            }
        }

        #endregion
        #endregion
        #region Properties

        [Browsable(false)]
        public Jallavik.Cms.Common.ContentBase EkItem
	    {
		    get{return _Item;}
	    }

        ///<summary>
        ///List of fields defined for this form.
        ///</summary>
        [
        Bindable(false),
        Category("Jallavik"),
        Description("List of fields defined for this form.")
        ]
        public FormFieldCollection Fields
        {
            get
            {
                // Refreshes m_Fields for the requested form ID before the collection is built.
                UpdateFields();
                if (m_Fields == null)
                {
                    // With no field list, a collection built from a null input is returned rather
                    // than null.
                    return new FormFieldCollection(FormFieldFactory.CreateFieldsProperty(null));
                }
                else
                {
                    // Handing out the live field list marks the control dirty, so the next Fill
                    // rebuilds the output with any changes made through the collection.
                    SetDirty();
                    return new FormFieldCollection(m_Fields);
                }
            }
        }

        protected System.Web.UI.HtmlControls.HtmlForm FormControl
        {
            get
            {
                // Found once by searching from the parent and then kept; in design time no search
                // is made and the property stays null.
                if (_FormControl == null && false == DesignTime)
                {
                   _FormControl = Jallavik.Cms.Common.EkFunctions.FindForm(this.Parent);
                }
                return _FormControl;
            }
        }

        [
        Bindable(true),
        Category("Jallavik WebParts"),
        Description("WEB PARTS ONLY: Allows a developer to set the starting folder for the personalization/collaboration selection dialog."),
        DefaultValue(0),
        Editor(typeof(DefaultFolderIDUITypeEditor), typeof(UITypeEditor)),
        System.Web.UI.WebControls.WebParts.Personalizable
        ]
        public long StartingFolderID
        {
            get
            {
                return _StartingFolderID;
            }
            set
            {
                _StartingFolderID = value;
            }
        }

        /// <summary>
        /// Used to override the xslt package file that is stored as a metadata to the asset
        /// </summary>
        [Bindable(false)]
        [Browsable(false)]
        [DefaultValue(0)]
        public override string DisplayXslt
        {
            get
            {
                return base.DisplayXslt;
            }
            set
            {
                base.DisplayXslt = value;
            }
        }
        #endregion
        #endregion

        public FormBlock()
		{
            // Default title, description and wrapper tag for the control.
            Title = "Form Block Control";
            Description = "Form Block Control";
            WrapTag = "div";
		}

        #region Form Handling
        #region Properties

        #region Wrapper Properties
        /// <summary>
        /// Post target for the form; it stays empty until SetPostPage fills it during Fill.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("#"),
        Description("The Path of the page you wish to post form results.")
        ]
        protected string PostResultsAt
        {
            get
            {
                return _action;
            }
            set
            {
                _action = value;
            }
        }
        
        protected long FormID
        {
            get
            {
                // Recomputed on every read, so the value follows the current query string and
                // DynamicParameter.
                return ( GetFormID() );
            }
        }

        protected bool Static
        {
            get
            {
                // Static when DynamicParameter is blank or equals the second standard value of
                // DynamicContentIDTypeConverter. For example "" gives true, while "id" gives false
                // and GetFormID then reads the query string.
                DynamicContentIDTypeConverter x = new DynamicContentIDTypeConverter();
                System.ComponentModel.TypeConverter.StandardValuesCollection svc = new System.ComponentModel.TypeConverter.StandardValuesCollection(x.GetStandardValues());
                if (svc[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        protected virtual bool IsPoll
        {
            get
            {
                // Subclasses override this to render a poll; the value is passed to the form APIs
                // and to the client validator.
                return ( false );
            }
        }

        protected System.Collections.Specialized.NameValueCollection FormPostBackData
        {
            get
            {
                return ( _FormPostBackData );
            }
            set
            {
                _FormPostBackData = value;
            }
        }

        protected virtual string SmartFormContainingElementName
        {
            get
            {
                // For example, ClientID "fb1" gives "fb1_content", the id of the div that wraps
                // the form and that the smart-form script attaches to.
                return( ClientID + "_content" ); 
            }
        }

        protected virtual string FormIdElementName
        {
            get 
            {
                // For example "__ekFormId_fb1": the hidden field that carries FormID, written by
                // WrapResponse and DefineFormContent.
                return( "__ekFormId_" + ClientID );
            }
        }

        protected virtual string FormStateElementName
        {
            get
            {
                // For example "__ekFormState_fb1": the hidden field the client sets to "in" or
                // "out" and that CheckForPostback reads.
                return( "__ekFormState_" + ClientID );
            }
        }

        #endregion
        #endregion

        #region Methods
        private void SetPostPage()
        {
            // Runs during Fill. An explicit PostResultsAt value is kept, only trimmed.
            _action = _action.Trim();
            if (_action == string.Empty)
            {
                string qStr = Page.Request.ServerVariables.Get("QUERY_STRING");
                string INPUTQUERY = "PostResultsAt=";
                // The PostResultsAt query value is honoured only when the request path contains
                // "/poll.aspx". For example, query "id=3&PostResultsAt=/done.aspx&x=1" gives
                // "/done.aspx", cut at the next "&".
                int index = qStr.IndexOf(INPUTQUERY);
                if (index > -1 && Page.Request.ServerVariables.Get("PATH_INFO").IndexOf("/poll.aspx") > -1)
                {
                    _action = qStr.Substring(index + INPUTQUERY.Length);
                    int rstIndex = _action.IndexOf("&");
                    if (rstIndex > -1)
                    {
                        _action = _action.Substring(0, rstIndex);
                    }
                    // clean the querystring
                    if (_action == string.Empty)
                    {
                        // remove this querystring
                        qStr = qStr.Replace("&" + INPUTQUERY, "");
                    }
                    // only a relative path on this site may be used as the post page
                    if (!Uri.IsWellFormedUriString(_action, UriKind.Relative) || _action.StartsWith("//") || _action.StartsWith("/\\") || _action.StartsWith("\\"))
                    {
                        // A rejected value falls through to the current-page default below.
                        _action = string.Empty;
                    }
                }
                if (_action == string.Empty)
                {
                    if (qStr != null && qStr.Length > 0)
                    {
                        qStr = "?" + qStr;
                    }
                    else
                    {
                        qStr = string.Empty;
                    }
                    // Default target is the current page with its query string, e.g.
                    // "/a.aspx?id=5". GetPostPage then finds it equal to GetCurrentPage and
                    // registers no script.
                    _action = Page.Request.CurrentExecutionFilePath + qStr;
                }
            }
        }

        private string GetCurrentPage()
        {
            // Builds the same "path?query" string as SetPostPage, so the two can be compared
            // directly; a blank query gives just the path.
            string qStr = Page.Request.ServerVariables.Get("QUERY_STRING");
            if (qStr != null && qStr.Trim().Length > 0)
            {
                return (Page.Request.CurrentExecutionFilePath + "?" + qStr);
            }
            else
            {
                return (Page.Request.CurrentExecutionFilePath);
            }
        }

        protected void GetPostPage()
        {
            PostResultsAt = PostResultsAt.Trim();
            // A script is needed only when the post target is a real page other than this one.
            if (PostResultsAt != string.Empty && PostResultsAt != "#" && PostResultsAt != GetCurrentPage())
            {
                FormName = GetFormClientID();
                StringBuilder sb = new StringBuilder();
                // The script points the page's form at the target and renames its __VIEWSTATE
                // field to NOVIEWSTATE, so the target does not receive it under the usual name.
                // The target is JS-escaped before it is placed in the quoted string.
                sb.AppendLine("var targetForm = document.getElementById('" + FormName + "');");
                sb.AppendLine("targetForm.action = \"" + Jallavik.Cms.API.JS.Escape(PostResultsAt) + "\";");
                sb.AppendLine("if( targetForm.__VIEWSTATE != null ) ");
                sb.AppendLine( "{" );
                sb.AppendLine( " targetForm.__VIEWSTATE.name = 'NOVIEWSTATE';" );
                sb.AppendLine( "}" );
                Jallavik.Cms.API.JS.RegisterJSBlock( this, sb.ToString(), this.ClientID + "_ChangeAction" );
            }

        }
        private void SetContentLanguage()
        {
            // A nonzero LanguageID overrides the API language for the load, and the previous value
            // is saved for ResetContentLanguage.
            if (LanguageID != 0)
            {
                m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                // Otherwise the current language is kept and copied to apiSupport, so both APIs
                // use the same language.
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        private void ResetContentLanguage()
        {
            // Restores only when SetContentLanguage saved a language.
            if (m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = m_LangIDBak;
            }
        }
        private long GetDynamicFormID()
        {
            try
            {
                if (this.Page.Request.QueryString[this.DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[this.DynamicParameter]);
                }
                return ( this.DefaultFormID );
            }
            catch
            {
                return ( this.DefaultFormID );
            }
        }
        private long GetFormID()
        {
            // Order of precedence: design time and static mode use DefaultFormID; otherwise the
            // query string is read, and zero or a failed parse falls back to the default.
            if (DesignTime)
                return ( DefaultFormID );
            if (Static)
                return ( DefaultFormID );

            long rslt = GetFormParameter();
            if (rslt == 0) 
                return ( DefaultFormID );
            return ( rslt );
        }
        private long GetFormParameter()
        {
            try
            {
                // Example: DynamicParameter "id,form" with query "?form=42". "id" is absent and
                // "form" gives 42. The first key that is present wins, even if it fails to parse.
                if (DynamicParameter.IndexOf(",") != -1)
                {
                    string[] Items = DynamicParameter.Split(',');
                    if (Items.Length > 0)
                    {
                        foreach (string Name in Items)
                        {
                            if (Page.Request.QueryString[Name] != null)
                            {
                                return (Convert.ToInt64(Page.Request.QueryString[Name]));
                            }
                        }
                    }
                }
                else
                {
                    if (this.Page.Request.QueryString[this.DynamicParameter] != null)
                    {
                        return ( Convert.ToInt64( this.Page.Request.QueryString[ this.DynamicParameter ] ));
                    }
                }
                // No matching key gives 0. A non-numeric value throws in Convert.ToInt64 and also
                // gives 0, which GetFormID turns into DefaultFormID.
                return ( 0 );
            }	
            catch
            {
                return ( 0 );
            }  
        }

        // Loads the Form 
        public override void Fill()
        {
            // Work happens only when the control is dirty and CallBackCheck allows it; SetClean at
            // the end turns further calls into no-ops until something marks it dirty again.
            if (Dirty && CallBackCheck())
            {
                _FillCount++;
                if (!DesignTime)
                {
                    // Cleared so the previous form's records cannot survive a load that finds
                    // nothing; LoadForm sets them again.
                    _smartform = null;
                    _formdata = null;
                    // The language must be set before LoadForm, which reads it and restores the
                    // saved one after the form lookup.
                    SetContentLanguage();
                    LoadForm(FormID);
                    NormalizeBase(ref _Item);
                    // Must follow LoadForm, because the row copies its columns from _Item.
                    CreateDataSet();
                    SetPostPage();
                    CatalogIconImageUrl = Connection.api.ApplicationPath + "images/application/icon_document.gif";
                    TitleIconImageUrl = "";
                    Title = " ";
                }

                // Also runs in design time, where nothing is loaded and BuildOutput takes its
                // design-time path.
                BuildOutput();
                SetClean();
            }  
        }

        protected virtual void LoadForm(long FormID)
        {
            // First tries the form-with-validation lookup in the current language. A null result
            // sends the ID to the smart-form path below.
            _formdata = Connection.contentapi.GetFormWithValidation(FormID, Connection.api.ContentLanguage);
            ResetContentLanguage();
            if (_formdata != null)
            {
                // Convert "Form" format to standard "CMS" format.
                ContentResult Result = new ContentResult();
                Result.Item = new ContentBase();
                Result.Item.FolderId = _formdata.FolderId;
                // Each date copy is wrapped so that a bad value leaves the default instead of
                // aborting the load.
                try
                {
                    Result.Item.DateModified = _formdata.DateModified;
                }
                catch
                {
                }
                Result.Item.Id = _formdata.Id;
                Result.Item.Title = _formdata.Title;
                Result.Item.QuickLink = _formdata.Quicklink;
                Result.Item.Teaser = _formdata.Teaser;
                // Form HTML is passed through DesignToForm.xslt in the application's
                // ContentDesigner folder before it is stored as the item's HTML.
                Result.Item.Html = Connection.api.XSLTransform(_formdata.Html, this.Page.Server.MapPath(Connection.api.ApplicationPath + "ContentDesigner/" + "DesignToForm.xslt"), true, false, null, true);
                // Blank or unparsable GoLive and EndDate strings leave the start and end dates
                // unset.
                if (_formdata.GoLive != null && _formdata.GoLive.Trim().Length > 0)
                {
                    try
                    {
                        Result.Item.StartDate = Convert.ToDateTime(_formdata.GoLive);
                    }
                    catch
                    {
                    }
                }
                if (_formdata.EndDate != null && _formdata.EndDate.Trim().Length > 0)
                {
                    try
                    {
                        Result.Item.EndDate = Convert.ToDateTime(_formdata.EndDate);
                    }
                    catch
                    {
                    }
                }

                Result.Item.UserId = _formdata.UserId;
                Result.Item.LastEditorFname = _formdata.EditorFirstName;
                Result.Item.LastEditorLname = _formdata.EditorLastName;
                Result.Item.HyperLink = _formdata.HyperLink;
                Result.Item.DisplayStartDate = _formdata.DisplayGoLive;
                Result.Item.ContentStatus = _formdata.Status;
                Result.Item.Language = Connection.api.ContentLanguage;
                Result.Item.DisplayDateModified = _formdata.DisplayLastEditDate;
                Result.Item.DisplayEndDate = _formdata.DisplayEndDate;
                Result.Item.EndDateAction = (EkEnumeration.CMSEndDateAction)(_formdata.EndDateAction);
                Result.Item.Comment = _formdata.Comment;
                Result.Item.Image = _formdata.Image;
                Result.Item.ImageThumbnail = _formdata.ImageThumbnail;
                _Item = Result.Item;
            }
            else
            {
                // Fallback: the ID is loaded as ordinary content, using the preview setting. If it
                // is found, its fields are copied back into a new FormData so that later code can
                // use _formdata in both cases.
                if ((_smartform = Connection.api.LoadContent(FormID, Connection.api.CmsPreview)) != null)
                {
                    _Item = _smartform.Item;
                    _formdata = new FormData();
                    _formdata.FolderId = _smartform.Item.FolderId;
                    try
                    {
                        _formdata.LastEditDate = Convert.ToString(_smartform.Item.DateModified);
                        _formdata.DateModified = _smartform.Item.DateModified;
                    }
                    catch
                    {
                    }
                    _formdata.Id = _smartform.Item.Id;
                    _formdata.Title = _smartform.Item.Title;
                    _formdata.Teaser = _smartform.Item.Teaser;
                    XmlConfigData Config = new XmlConfigData();
                    Config = Connection.contentapi.GetXmlConfiguration(_smartform.Item.XMLCollectionID);
                    if (Config != null)
                    {
                        string designPackageXSLT;
                        string entryDesignXSLT;
                        // With a design configuration, the package XSLT is unpacked and turned
                        // into an entry XSLT, which is applied to the content HTML.
                        // DefineFormContent wraps the result and registers the smart-form init
                        // script.
                        designPackageXSLT = Connection.api.TransformXsltPackage(Config.PackageXslt, this.Page.Server.MapPath(Connection.api.ApplicationPath + "ContentDesigner/" + "unpackageDesign.xslt"), true);
                        entryDesignXSLT = Connection.api.TransformXsltPackage(designPackageXSLT, this.Page.Server.MapPath(Connection.api.ApplicationPath + "ContentDesigner/" + "DesignToEntryXSLT.xslt"), true);
                        _formdata.Html = DefineFormContent(Connection.api.TransformXsltPackage(_smartform.Item.Html, entryDesignXSLT, false));
                    }
                    else
                    {
                        // Without a configuration the stored HTML is used as is, without the
                        // smart-form wrapper.
                        _formdata.Html = _smartform.Item.Html;
                    }
                    if (_smartform.Item.StartDate != null)
                    {
                        try
                        {
                            _formdata.GoLive = Convert.ToString(_smartform.Item.StartDate);
                        }
                        catch
                        {
                        }
                    }

                    if (_smartform.Item.EndDate != null)
                    {
                        try
                        {
                            _formdata.EndDate = Convert.ToString(_smartform.Item.EndDate);
                        }
                        catch
                        {
                        }
                    }

                    _formdata.EditorFirstName = _smartform.Item.LastEditorFname;
                    _formdata.EditorLastName = _smartform.Item.LastEditorLname;
                    _formdata.HyperLink = _smartform.Item.HyperLink;

                    _formdata.DisplayGoLive = _smartform.Item.DisplayStartDate;
                    _formdata.Status = _smartform.Item.ContentStatus;
                    _formdata.LanguageId = _smartform.Item.Language;
                    _formdata.DisplayLastEditDate = _smartform.Item.DisplayDateModified;
                    _formdata.DisplayEndDate = _smartform.Item.DisplayEndDate;
                    _formdata.EndDateAction = Convert.ToUInt16(_smartform.Item.EndDateAction);
                    _formdata.Comment = _smartform.Item.Comment;
                    _formdata.Image = _smartform.Item.Image;
                    _formdata.ImageThumbnail = _smartform.Item.ImageThumbnail;
                }
                else
                {
                    // Neither lookup found the ID. An empty item keeps _Item non-null for
                    // CreateDataSet and Wrap, while _formdata stays null.
                    _Item = new ContentBase();
                }
            }
        }

        protected virtual void UpdateFields()
        {
            try
            {
                // A requested ID of zero clears the fields; the same ID as last time reuses the
                // existing m_Fields.
                if (m_ReqFieldsForFormID != 0)
                {
                    if (m_ReqFieldsForFormID != m_FieldsForFormID)
                    {
                        // update the fields
                        FormFieldList FormList;
                        // At run time the fields are parsed from the loaded form HTML, so LoadForm
                        // must have run. In design time they come from the connection by ID, with
                        // -1 as the second argument.
                        if (false == DesignTime)
                        {
                            FormList = Connection.contentapi.GetFormFieldList(_formdata.Html);
                        }
                        else
                        {
                            FormList = Connection.GetFormFieldList(m_ReqFieldsForFormID, -1);
                        }
                        m_Fields = FormFieldFactory.CreateFieldsProperty(FormList);
                    }
                }
                else
                {
                    m_Fields = null;
                }
                // Records which ID the list belongs to, even when the list was cleared.
                m_FieldsForFormID = m_ReqFieldsForFormID;
            }
            catch
            {
                // Any failure, including a null _formdata, clears the list and resets the tracked
                // ID to 0, so the next call tries again.
                m_Fields = null;
                m_FieldsForFormID = 0;
            }
        }

        private void CreateDataSet()
        {
            // Rows are cleared first, so the table holds at most the current row and Count is 0 or
            // 1.
            _Item2.Tables[0].Rows.Clear();
            ContentItem.ContentRow Row = (ContentItem.ContentRow)(_Item2.Tables[0].NewRow());
            Row.DateModified = _Item.DateModified;
            Row.ID = _Item.Id;
            Row.Title = _Item.Title;
            Row.QuickLink = _Item.QuickLink;
            Row.Teaser = _Item.Teaser;
            Row.Html = _Item.Html;
            Row.StartDate = _Item.StartDate;
            Row.EndDate = _Item.EndDate;
            Row.LastEditorFname = _Item.LastEditorFname;
            Row.LastEditorLname = _Item.LastEditorLname;
            Row.Hyperlink = _Item.HyperLink;
            Row.DisplayStartDate = _Item.DisplayStartDate;
            Row.FolderID = _Item.FolderId;
            Row.ContentStatus = _Item.ContentStatus;
            Row.Language = (long)(_Item.Language);
            Row.DisplayDateModified = _Item.DisplayDateModified;
            Row.DisplayEndDate = _Item.DisplayEndDate;
            Row.EndDateAction = (long)(Convert.ToInt32(_Item.EndDateAction));
            Row.Comment = _Item.Comment;
            Row.Image = _Item.Image;
            Row.ImageThumbnail = _Item.ImageThumbnail;	
            _Item2.Tables[0].Rows.Add( (DataRow)Row );
        }

        protected virtual int ToolBarWebMenuDisplayType(EkWebMenu menu)
        {
            // Subclasses override this to give the toolbar a different display type.
            return (menu.DisplayType.Form);
        }

        public override string Wrap(string Html)
        {
            // Toolbar markup is added at most once, only at run time and only outside preview; any
            // error returns the plain HTML.
            if (!Wrapped)
            {
                if (RunTime)
                {
                    try
                    {
                        if (!Connection.api.CmsPreview)
                        {
                            Jallavik.Cms.ToolBar.EkWebMenu menu = (Jallavik.Cms.ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                            menu.MenuContent.Append( Html );
                            Jallavik.Cms.ToolBar.EkWebMenuObjInfo menuObjInfo = menu.ObjectInformation;
                            menuObjInfo.ObjectTitle = EkItem.Title;
                            try
                            {
                                // A folder ID that cannot be converted becomes 0.
                                menuObjInfo.FolderId = Convert.ToInt64(EkItem.FolderId);
                            }
                            catch
                            {
                                menuObjInfo.FolderId = 0;
                            }
                            menuObjInfo.ObjectType = Convert.ToInt32(_Item.ContentType).ToString();
                            menuObjInfo.ObjectId = _Item.Id;
                            menuObjInfo.ObjectStatus = _Item.ContentStatus;
                            menuObjInfo.ObjectLanguage = Connection.api.ContentLanguage;
                            // Toolbar language: the item's language when it matches the
                            // SiteLanguage cookie or when its text form is non-empty; otherwise
                            // the content language set above, or the default content language when
                            // multilingual is off.
                            if (_Item.Language == Convert.ToInt32(Connection.api.GetCookieValue("SiteLanguage")))
                            {
                                menuObjInfo.ObjectLanguage = _Item.Language;
                            }
                            else if (Convert.ToString(_Item.Language) != string.Empty)
                            {
                                menuObjInfo.ObjectLanguage = _Item.Language;
                            }

                            else if (Connection.api.EnableMultilingual == 0)
                            {
                                menuObjInfo.ObjectLanguage = Connection.api.DefaultContentLanguage;
                            }
                            menu.DisplayType.DisplayType = ToolBarWebMenuDisplayType(menu);
                            // Set before rendering, so later Wrap calls leave their input alone.
                            Wrapped = true;
                            return menu.Render().ToString();
                        }
                        else
                        {
                            return Html;
                        }
                    }
                    catch
                    {
                        return Html;
                    }
                }
                else
                {
                    return Html;
                }
            }
            else
            {
                return Html;
            }
        }

        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Design mode writes a summary instead of the live form.
                if (DesignMode == true)
                {
                    CollectDesignTimeInformation();
                    writer.Write(DesignTimeDisplay());
                }
                else
                {
                    // Throws unless the control renders inside a server form; the catch below
                    // turns that into the error placeholder at run time.
                    Page.VerifyRenderingInServerForm(this);

                    bool bClearMode = false;
                    // Records whether Text was empty before Fill, so text built only for this
                    // render is handed to ClearText after it is written.
                    if (Text.Trim() == string.Empty) { bClearMode = true; }

                    Fill();

                    if (Text.Trim() == string.Empty)
                    {
                        // With no form output, a stub EkFmValidate that accepts every submit is
                        // written instead.
                        Text = "<script type=\"text/javascript\" language=\"Javascript\">function EkFmValidate(formObj){ return true; }</script>";
                    }

                    if (!Hide)
                    {
                        if (WrapMe)
                        {
                            writer.Write(Wrap(Text));
                        }
                        else
                        {
                            writer.Write(Text);
                        }
                    }
                    else
                    {
                        // A hidden control writes only the DesignTimeParse placeholder naming the
                        // type and form ID.
                        writer.Write(DesignTimeParse(this.GetType().Name + "[ID=" + DefaultFormID.ToString() + "]"));
                    }
                    if (bClearMode) ClearText();
                    base.RenderContents(writer);
                }
            }
            catch (Exception ex)
            {
                // Design time shows the exception text. At run time the text is kept in _Error and
                // only a placeholder is written.
                if (DesignTime == true)
                {
                    writer.Write(ErrorNotice);
                    writer.Write(ex.ToString());
                }
                else
                {
                    _Error = ex.ToString();
                    writer.Write(DesignTimeParse(this.GetType().Name + "[ID=" + DefaultFormID.ToString() + "] - Error occurred"));
                }
            }
        }

        #region Controls for smart forms

        private string GetIdentifier(long FormID, bool IncludeTags, int LanguageID)
        {
            // Cache key made by joining form ID, tag flag and language with no separators. For
            // example, FormID 42 and language 1033 give "formblock_42", then the GetIntFromBool
            // value, then "1033".
            return string.Concat("formblock_", FormID, GetIntFromBool(IncludeTags), LanguageID);
        }

        protected override bool IsCached()
        {
            bool IsCached = false;
            // Sets _identifier as a side effect; BuildOutput relies on this for both its cache
            // read and its later PutCache.
            _identifier = GetIdentifier(FormID, IncludeTags, LanguageID);
            if (Cache.GetCache(_identifier) != null)
            {
                IsCached = true;
            }

            return IsCached;
        }

        protected override void BuildOutput()
        {
            // A preset Text is kept and only wrapped later; new output is built only when Text is
            // empty.
            if (Text.Trim() == string.Empty)
            {
                WrapMe = false;
                try
                {
                    string FormContent = string.Empty;
                    int AutoPostBack = 0;
                    // Registers the post-target script using the action chosen by SetPostPage in
                    // Fill.
                    GetPostPage();
                    // IsCached is evaluated first in this condition, so _identifier is set before
                    // the cache is used anywhere below.
                    if (IsCached() == true && Cache.Cacheable() == true)
                    {
                        FormContent = ( (string)Cache.GetCache(_identifier) );
                    }
                    // A postback for this block, meaning the state field was posted as "in",
                    // forces a fresh build so posted values are processed instead of cached HTML
                    // being shown.
                    if (CheckForPostback())
                    {
                        AutoPostBack = 1; // POSTBACK
                    }
                    if (FormContent == null || FormContent == String.Empty || AutoPostBack == 1)
                    {
                        UpdateFields();
                        // The current field list is turned into prefill items and a field list for
                        // the API call.
                        FormFieldDataItem[] Items = FormFieldFactory.CreateDataItems(m_Fields);
                        FormFieldList FormList = FormFieldFactory.CreateFormFieldList(m_Fields);
                    
                        if (DesignTime == true)
                        {
                            // Design time calls the connection's form-block method directly with
                            // the ID and settings.
                            FormContent = Connection.ShowFormBlock(FormID, IncludeTags, LanguageID, AutoPostBack, IsPoll, FormPostBackData, Items, FormList);
                        }
                        else // RunTime
                        {
                            FormRequestData req = new FormRequestData();
                            req.Id = FormID;
                            req.IsPoll = IsPoll;
                            req.Language = _formdata.LanguageId;
                            req.PostBackType = (EkEnumeration.DefaultOrBool)(AutoPostBack);
                            req.PreFillFielddata = Items;
                            req.SearchHighlightParam = null;
                            req.PostBackData = FormPostBackData;
                            req.TagRequired = IncludeTags;
                            req.FieldList = FormList;
                            // Smart forms go straight to DisplayFormContentItem, which receives
                            // _formdata by reference.
                            if (null != _smartform && null != _formdata)
                            {
                                FormContent = Connection.api.DisplayFormContentItem(req, ref _formdata);
                            }
                            else if (1 == AutoPostBack || -1 == _Item.Html.IndexOf(" design_") && -1 == _Item.Html.IndexOf(" ektdesignns_"))
                            {
                                // Reached for postbacks and for HTML lacking both the " design_"
                                // and " ektdesignns_" markers; marked HTML is a designed form and
                                // is handled below with submission limits.
                                FormContent = CallApiFormBlock(req);
                            }
                            else
                            {
                                long count = 0L;

                                bool autofill = _formdata.Autofill;
                                long maxCount = 0L;
                                string storeDataTo = _formdata.StoreDataTo;

                                // Submissions are counted on the server only when data is stored
                                // to the database and a user is logged in (UserId > 0). The
                                // element id comes from the first "design_choices" div that has an
                                // id, or stays empty.
                                if ((storeDataTo.IndexOf("db") > -1 || storeDataTo.IndexOf("both") > -1) && Connection.api.RequestInformationRef.UserId > 0)
                                {
                                    string elementId = "";
                                    System.Text.RegularExpressions.Match elementIdMatch = System.Text.RegularExpressions.Regex.Match(_Item.Html, @"<div class=""design_choices""[^>]* id=""([^""]+)""");
                                    if (elementIdMatch.Success)
                                    {
                                        elementId = elementIdMatch.Groups[1].Value;
                                    }
                                    count = Connection.contentapi.GetFormSubmissionCountById(FormID, elementId);

                                    // Autofill stays on only if the form allows it and this user
                                    // has submitted before.
                                    autofill = autofill && count > 0;
                                }
                                else
                                {
                                    autofill = false;
                                    // Otherwise the count comes from the first value of a cookie
                                    // named after the form ID, with "_" and PollRevision appended
                                    // when set, e.g. "42_3". No cookie leaves the count at 0.
                                    string cookieName = req.Id.ToString();
                                    if (_formdata.PollRevision.Length > 0)
                                    {
                                        cookieName = cookieName + "_" + _formdata.PollRevision.ToString();
                                    }
                                    if (Page.Request.Cookies.Get(cookieName) != null)
                                    {
                                        HttpCookie formUserCookie = Page.Request.Cookies[cookieName];
                                        if (formUserCookie != null)
                                        {
                                            count = System.Convert.ToInt64(formUserCookie.Values[0]);
                                        }
                                    }
                                }
                                // Parse value in StoreDataTo, in case it is "Store to db only by maximum submissions - <number>", so we get the real max count number.
                                System.Text.RegularExpressions.Match dbOnlyWithMaximumSubmissionsMatch = System.Text.RegularExpressions.Regex.Match(storeDataTo, @"[\w\W]\,\$(\d+)", System.Text.RegularExpressions.RegexOptions.IgnoreCase);
                                if (dbOnlyWithMaximumSubmissionsMatch.Success)
                                {
                                    // Example: storeDataTo "db,$5" matches "b,$5" and sets
                                    // maxCount to 5. No match leaves 0, which means no limit.
                                    long.TryParse(dbOnlyWithMaximumSubmissionsMatch.Groups[1].Value, out maxCount);
                                }

                                bool showPollReport = false;

                                // A request value showreport=true, in any letter case, asks for
                                // the report rather than the entry form.
                                if (!String.IsNullOrEmpty(Page.Request["showreport"]) && Page.Request["showreport"].ToLower() == "true")
                                {
                                    showPollReport = true;
                                }

                                // Below the limit, or with no limit, and with no report requested,
                                // the entry form is rendered with the autofill choice and wrapped
                                // for the smart-form script. Otherwise the legacy call is used,
                                // e.g. when maxCount is 5 and count is 5.
                                if (count < maxCount || maxCount == 0)
                                {
                                    if (!showPollReport)
                                    {
                                        req.AutoFill = autofill;
                                        FormContent = Connection.api.DisplayFormContentItem(req, ref _formdata);
                                        FormContent = DefineFormContent(FormContent);
                                    }
                                    else
                                    {
                                        FormContent = CallApiFormBlock(req);
                                    }
                                }
                                else
                                {
                                    FormContent = CallApiFormBlock(req);
                                }

                            }
                        }
                        // Only non-empty, non-postback output is cached, for CacheInterval
                        // seconds.
                        if (FormContent != string.Empty && Cache.Cacheable() == true && AutoPostBack == 0)
                        {
                            Cache.PutCache(_identifier, FormContent, CacheInterval);
                        }
                    }

                    try
                    {
                        // When a session exists, a script adds a hidden field holding the session
                        // ID to the page form, only if no element with that id exists yet. Any
                        // error here is ignored so the form still renders.
                        if (HttpContext.Current != null && HttpContext.Current.Session != null)
                        {
                            string fieldId = this.FormControl.ClientID + "_sessionId";
                            string html = string.Format("<input type=\"hidden\" name=\"{0}\" id=\"{0}\" class=\"ektronsessionidfield\" value=\"{1}\" />", fieldId, HttpContext.Current.Session.SessionID);
                            string js = string.Format("if($jallavik('#{0}').length == 0) $jallavik('{1}').appendTo('#{2}');", fieldId, html, this.FormControl.ClientID);
                            Jallavik.Cms.API.JS.RegisterJSBlock(this, js, this.ClientID + "_InitSessionField" );
                         }
                    }
                    catch (Exception)
                    {
                    }

                    // Empty output falls back to the placeholder naming the type and form ID.
                    if (FormContent.Trim() != string.Empty)
                    {
                        Text = FormContent;
                    }
                    else
                    {
                        Text = DesignTimeParse(this.GetType().Name + "[ID=" + FormID.ToString() + "]");
                    }
                }
                catch (WsDneException e)
                {
                    // Missing-item and null-reference errors give the plain placeholder; other
                    // errors add "Error occurred" and keep the details in _Error.
                    Text = DesignTimeParse(this.GetType().Name + "[ID=" + FormID.ToString() + "]");
                }
                catch (NullReferenceException e)
                {
                    Text = DesignTimeParse(this.GetType().Name + "[ID=" + FormID.ToString() + "]");
                }
                catch (Exception ex)
                {
                    Text = DesignTimeParse(this.GetType().Name + "[ID=" + FormID.ToString() + "] - Error occurred");
                    _Error = ex.ToString();
                }
            }
            else
            {
                WrapMe = true;
            }
        }
        #endregion

        protected virtual string CallApiFormBlock(FormRequestData req)
        {
            // Legacy rendering; the API receives _formdata by reference.
            string FormContent = Connection.api.ecmFormBlock(req, ref _formdata, false);

            FormContent = WrapResponse(FormContent);

            return FormContent;
        }

        protected virtual string WrapResponse(string html)
        {
            // Example: ClientID "fb1" and FormID 42 give <div id="fb1_content"> holding a hidden
            // "__ekFormId_fb1" input with value 42, followed by the form HTML.
            StringBuilder sb = new StringBuilder();
            sb.Append("<div id=\"").Append(SmartFormContainingElementName).AppendLine("\">");
            sb.Append("<input type=\"hidden\" id=\"").Append(FormIdElementName).Append("\" name=\"")
                .Append(FormIdElementName).Append("\" value=\"").Append(FormID).AppendLine("\" />");
            sb.Append(html);
            sb.AppendLine("</div>");
            return sb.ToString();
        }

        protected virtual string DefineFormContent(string FormContent)
        {
            // Registers the init script that turns the wrapping div into a smart form.
            AddInitSmartForm();

            StringBuilder sb = new StringBuilder();
            sb.Append("<div id=\"").Append(SmartFormContainingElementName).Append("\"");
            sb.Append(" class=\"").Append("design_content design_mode_entry jallavik-ui-form\" contentEditable=\"false\"");
            // Mouse handlers set the state field to "in" while the pointer is over the form and to
            // "out" when it leaves; errors are swallowed if the script is not loaded.
            // CheckForPostback treats a posted "in" as a postback of this block.
            sb.Append(" onmouseover=\"try{ Jallavik.FormBlock.setState('").Append(FormStateElementName).Append("', 'in') }catch(ex){}\"");
            sb.Append(" onmouseout=\"try{ Jallavik.FormBlock.setState('").Append(FormStateElementName).Append("', 'out') }catch(ex){}\"");
            sb.AppendLine(">");
            sb.Append("<input type=\"hidden\" id=\"").Append(FormIdElementName).Append("\" name=\"").Append(FormIdElementName).Append("\" value=\"").Append(FormID).AppendLine("\" />");
            // The state starts as "out", so a post made without entering the block is not taken as
            // its postback.
            sb.Append("<input type=\"hidden\" id=\"").Append(FormStateElementName).Append("\" name=\"").Append(FormStateElementName).AppendLine("\" value=\"out\" />");
            sb.Append(FormContent);
            sb.AppendLine("</div>");
            return sb.ToString();
        }

        protected virtual void AddInitSmartForm()
        {
            StringBuilder sb = new StringBuilder();
            // Settings object holding resource paths, the content language and the localized menu
            // and validation strings. Each message is JS-escaped and has an English fallback.
            sb.AppendLine("var settings = ");
            sb.Append("{").Append("   srcPath: \"").Append(Connection.api.ApplicationPath).AppendLine("ContentDesigner/\"");
            sb.Append(",   skinPath: \"").Append(Connection.api.ApplicationPath).AppendLine("csslib/ContentDesigner/\"");
            sb.Append(",   editorSkinPath: \"").Append(Connection.api.ApplicationPath).AppendLine("csslib/Editor/\"");
            sb.Append(",   langType: ").AppendLine(Connection.api.ContentLanguage.ToString());
            sb.AppendLine(",   localizedStrings: ");
            sb.Append("    { stdOK: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("btn ok", "OK"))).AppendLine("\"");
            sb.Append("    , stdCancel: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("btn cancel", "Cancel"))).AppendLine("\"");
            sb.Append("    , mnuInsAbv: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl insert above", "Insert Above"))).AppendLine("\"");
            sb.Append("    , mnuInsBel: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl insert below", "Insert Below"))).AppendLine("\"");
            sb.Append("    , mnuDupl: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl duplicate", "Duplicate"))).AppendLine("\"");
            sb.Append("    , mnuMvUp: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl move up", "Move Up"))).AppendLine("\"");
            sb.Append("    , mnuMvDn: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl move down", "Move Down"))).AppendLine("\"");
            sb.Append("    , mnuRem: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl remove", "Remove"))).AppendLine("\"");
            sb.Append("    , sFld: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl field", "Field"))).AppendLine("\"");
            sb.Append("    , sInvFld: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("err invalid field", "At least one field is not valid. Please correct it and try again."))).AppendLine("\"");
            sb.Append("    , sShow: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl show", "Show"))).AppendLine("\"");
            sb.Append("    , sHide: \"").Append(Jallavik.Cms.API.JS.Escape(GetMessage("lbl hide", "Hide"))).AppendLine("\"");
            sb.AppendLine("    }");
            sb.AppendLine("};");

            sb.AppendLine("try {");
            // Creates the smart form on the containing div, stores it under the control's UniqueID
            // and calls onload; an alert reports any error thrown during setup.
            sb.Append("    var sf = Jallavik.SmartForm.create(\"").Append(SmartFormContainingElementName).AppendLine("\", settings);");
            sb.Append("    Jallavik.SmartForm.instances[\"").Append(this.UniqueID).AppendLine("\"] = sf;");
            sb.AppendLine("    if (sf) sf.onload();");
            sb.AppendLine("} catch (ex) {");
            sb.AppendLine("    alert('Error initializing smart form: ' + ex.message);");
            sb.AppendLine("}");

            // Registered under a key derived from ClientID.
            Jallavik.Cms.API.JS.RegisterJSBlock(this, sb.ToString(), this.ClientID + "_InitSmartForm" );
        }

        /// <summary>
        /// Registers the smart-form stylesheets (one for all browsers plus IE7 screen and print
        /// variants), then the scripts the smart form and client form code depend on, then a
        /// RedirectLink init call.
        /// </summary>
        protected virtual void RegisterClientResources()
        {

            // CSS
            Jallavik.Cms.Framework.UI.CssResolver
                .Create(Connection.api.AppPath + "csslib/contentdesigner/jallavik.smartform.css", BrowserTarget.All, "")
                .Register(this, true);
            Jallavik.Cms.Framework.UI.CssResolver
                .Create(Connection.api.AppPath + "csslib/contentdesigner/jallavik.smartform.ie7.css", BrowserTarget.IE7, "")
                .Register(this, true);
            Jallavik.Cms.Framework.UI.CssResolver
                .Create(Connection.api.AppPath + "csslib/contentdesigner/jallavik.smartform.ie7.print.css", BrowserTarget.IE7, "print")
                .Register(this, true);

            // JavaScript
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJSON);
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikSmartFormJS);
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.api.ApplicationPath + "ContentDesigner/ekxbrowser.js", "EkXBrowser");
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikCFormsJS);
            Jallavik.Cms.Framework.UI.JavaScript.Register(this, Connection.api.ApplicationPath + "java/redirectlink.js", true);
            Jallavik.Cms.Framework.UI.JavaScriptResolver.RegisterJavaScriptBlock(this, "Jallavik.Controls.FormBlock.Utility.RedirectLink.init();", true);
        }
        #endregion
        #endregion


		protected override void OnInit(EventArgs e)
		{
			base.OnInit(e);
            // Captures the form ID at init so UpdateFields knows which form's fields are wanted.
            m_ReqFieldsForFormID = FormID;
		}

		protected override void OnLoad(EventArgs e)
		{
            // On a first request at run time, a visible control makes sure FormName is set and
            // attaches the validator when the page form exists and the form ID is nonzero. A
            // postback only removes the mouse handler attributes.
            if (false == CheckForPostback())
            {
                if (true == RunTime)
                {
                    if (this.Visible == true)
                    {
                        if (this.FormName == string.Empty)
                        {
                            FormName = GetFormClientID();
                        }
                        if (null != FormControl && this.GetFormID() != 0)
                        {
                            this.AddValidationCode();
                        }
                    }
                }

            }
            else
            {
                this.RemoveOnmouseEvent();
            }
            base.OnLoad(e);
		}

        protected override void OnPreRender(System.EventArgs e)
        {
            // Client resources are registered only for visible controls.
            if (this.Visible == true)
            {
                RegisterClientResources();
            }
            base.OnPreRender(e);
        }


        /// <summary>
        /// While in Postback mode, on mouse out don't turn off the smart form state.
        /// </summary>
        protected void RemoveOnmouseEvent()
        {
            // if runtime
            // remove onmouseover and onmouseout from attributes.
            if (RunTime)
            {
                this.Attributes.Remove("onmouseover");
                this.Attributes.Remove("onmouseout");
            }
        }

        #region Validation code

        protected virtual void AddValidationCode()
        {
            // The instance script comes first, then the submit hook that calls into it.
            AddValidationInstance();
            AddValidationSubmit();
        }

        protected virtual void AddValidationInstance()
        {
            // Includes the base Jallavik script and formblock.js, on which the create call
            // depends.
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Jallavik.Cms.API.JS.ManagedScript.JallavikJS);
            Jallavik.Cms.API.JS.RegisterJSInclude(this, Connection.api.ApplicationPath + "java/jallavik.formblock.js", "JallavikFormBlockJS");

            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Jallavik.FormBlock.create(");
            sb.AppendLine("{");

            sb.Append("    id: \"").Append(this.ClientID).AppendLine("\",");
            sb.Append("    formId: \"").Append(FormID).AppendLine("\",");
            sb.Append("    isPoll: ").Append(IsPoll.ToString().ToLower()).AppendLine(",");

            // _smartform and _formdata are set by LoadForm during Fill. When this runs before Fill
            // they are null, so isSmartForm is false and no legacy rule count is written.
            bool isSmartForm = null != _smartform;
            sb.Append("    isSmartForm: ").Append(isSmartForm.ToString().ToLower()).AppendLine(",");
            if (isSmartForm)
            {
                // Smart forms also get their design ID and a schema URL of the form
                // ApplicationPath + "webservices/rest.svc/xmlconfigs/<id>.xsd".
                sb.Append("    smartFormDesignId: \"").Append(_smartform.Item.XMLCollectionID).AppendLine("\",");
                sb.Append("    smartFormSchemaUrl: \"").Append(Connection.api.ApplicationPath)
                    .Append("webservices/rest.svc/xmlconfigs/").Append(_smartform.Item.XMLCollectionID).Append(".xsd").AppendLine("\",");
            }

            if (null != _formdata)
            {
                // Number of legacy validation entries, or 0 when there are none.
                sb.Append("    legacyValidationRules: ").Append(_formdata.Validation != null ? _formdata.Validation.Length : 0).AppendLine(",");
            }

            sb.Append("    smartFormContainingElementName: \"").Append(SmartFormContainingElementName).AppendLine("\",");
            sb.Append("    formStateElementName: \"").Append(FormStateElementName).AppendLine("\"");

            sb.AppendLine("});");

            Jallavik.Cms.API.JS.RegisterJSBlock(this, sb.ToString(), this.ClientID + "_ValidationInstance" );
        }
        
        protected virtual void AddValidationSubmit()
        {
            // The script disables submit buttons inside .jallavik-ui-form blocks and lets the
            // submit proceed, except that it returns false when Jallavik.FormBlock.validate
            // rejects the form, and in the captcha branch it returns
            // Jallavik.Captcha.IsOnPageBuilderMode().
            string formBlockSubmitScript = "if('undefined' == typeof Jallavik){$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}else{if(!!Jallavik.Captcha && !!typeof Jallavik.Captcha.SubmitValidator){return Jallavik.Captcha.IsOnPageBuilderMode();}else{if(!!Jallavik.FormBlock && !!typeof Jallavik.FormBlock.validate){if(Jallavik.FormBlock.validate(this)){$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}else{return false;}}else{$jallavik('.jallavik-ui-form input[type=submit]').attr('disabled','disable');return true;}}}";
            // Existing onsubmit code is kept and the script is appended after it. The Contains
            // check stops the same script from being added twice when several blocks share the
            // form.
            if (null != FormControl.Attributes["onsubmit"])
            {
                string onsubmitValue = FormControl.Attributes["onsubmit"];

                // Don't add code if it already exists
                if ( !onsubmitValue.Contains( formBlockSubmitScript ) )
                {
                    FormControl.Attributes["onsubmit"] = onsubmitValue + formBlockSubmitScript;
                }
            }
            else
            {
                FormControl.Attributes.Add("onsubmit", formBlockSubmitScript);
            }
        }

        protected virtual bool CheckForPostback()
        {
            // check for this specific id or ids
            bool IsPostback = false;
            try
            {
                // This block posted back only if its hidden state field was sent as "in". Any
                // error, such as a missing request, counts as no postback.
                if (true == RunTime && "in" == this.Page.Request.Form[FormStateElementName ])
                {
                    IsPostback = true;
                }
            }
            catch
            {
            }
            return ( IsPostback );
        }
        #endregion

        // overload tostring function
        public override string ToString()
        {
            // Preset text gets the toolbar wrapper, as in RenderContents.
            if ( WrapMe )
            {
                return Wrap(Text);
            }
            else
            {
                return this.Text;
            }
        }

        /// <summary>
        /// Returns the enumerator to before the first row.
        /// </summary>
        public void Reset() { index = -1; }
        [Browsable(false)]
        public object Current
        {
            get
            {
                // With no rows, Current is an empty string rather than a row.
                if (Count > 0)
                {
                    return _Item2.Tables[0].Rows[index];
                }
                else
                {
                    return string.Empty;
                }
            }
        }
        public bool MoveNext()
        {
            // Starting from -1, the first MoveNext lands on row 0; it returns false once past the
            // last row.
            index = index + 1;
            return (index < Count);
        }
        
        [Browsable(false)]
        public bool IsSynchronized
        {
            get
            {
                return ( _Item2.Tables[0].Rows.IsSynchronized );
            }
        }

        [Browsable(false)]
        public int Count
        {
            get
            {
                // A missing table or any other error counts as zero rows.
                try
                {
                    return (_Item2.Tables[0].Rows.Count);
                }
                catch
                {
                    return (0);
                }
            }
        }

        public void CopyTo(System.Array array, int i)
        {
            _Item2.Tables[0].Rows.CopyTo(array, i);
        }

        [Browsable(false)]
        public object SyncRoot
        {
            get
            {
                return ( _Item2.Tables[0].Rows.SyncRoot );
            }
        }

        public System.Collections.IEnumerator GetEnumerator()
        {
            return (_Item2.Tables[0].Rows.GetEnumerator());
        }

        public ContentItem.ContentRow this[int i]
        {
            // Indexes the loaded rows; with the one-row table only 0 is valid.
            get { return (ContentItem.ContentRow)_Item2.Tables[0].Rows[i]; }
        }

        public System.Web.UI.DataSourceView GetView(string viewName)
        {
            // The view is created on first request and reused afterwards.
            if (_dsv == null)
            {
                _dsv = new EkDataSourceView(this, this.ID, _Item2);
            }
            return _dsv;
        }

        public System.Collections.ICollection GetViewNames()
        {
            System.Collections.ArrayList vn = new System.Collections.ArrayList();
            // Only one view name is offered.
            vn.Add("FormResult");
            return vn;
        }

        event System.EventHandler System.Web.UI.IDataSource.DataSourceChanged
        {
            // Handlers are stored in the Events list under the static key.
            add { Events.AddHandler(_OnDataSourceChanged, value); }
            remove { Events.RemoveHandler(_OnDataSourceChanged, value); }
        }

        public bool ContainsListCollection
        {
            // The list-source members delegate to the content table.
            get { return ((System.ComponentModel.IListSource)_Item2.Tables[0]).ContainsListCollection; }
        }

        public System.Collections.IList GetList()
        {
            return ((System.ComponentModel.IListSource)_Item2.Tables[0]).GetList();
        }

        #region Designer support stuff
        private string DesignTimeDisplay()
        {
            // Rebuilt only when Text is empty or the control is dirty. In design time the final
            // Text is the DesignTimeParse placeholder naming the type and form ID.
            if (Text == string.Empty || Dirty == true)
            {
                if (DesignTime == true)
                {
                    UpdateFields();
                    FormFieldDataItem[] DesignTimeItems = FormFieldFactory.CreateDataItems(m_Fields);
                    FormFieldList DesignTimeFormList = FormFieldFactory.CreateFormFieldList(m_Fields);
                    Text = Connection.ShowFormBlock(FormID, IncludeTags, LanguageID, 0, IsPoll, FormPostBackData, DesignTimeItems, DesignTimeFormList);
                    Text = DesignTimeParse(this.GetType().Name + "[ID=" + FormID.ToString() + "]");
                }
            }
            return ( Text.ToString() );
        }
        private void CollectDesignTimeInformation()
        {
            // Built once and kept until the DefaultFormID setter clears it.
            if (m_strHtml.Length == 0)
            {
                m_strHtml = "<div>";
                m_strHtml += "<p>Present the Form with ID = " + DefaultFormID.ToString() + ".</p>";
                m_strHtml += "<p>Display in the Language = " + LangugeDescription(Language) + ".</p>";

                m_strHtml += "</div>";
            }
        }
        private string LangugeDescription(int iLang)
        {
            System.Text.StringBuilder sb = new System.Text.StringBuilder();
            // Returns the language number as decimal text, e.g. 1033 gives "1033".
            sb.Append(iLang);

        	return (sb.ToString());
        }
        #endregion
    }
}
