/*
 * Renders a content rating and review widget by gathering settings into a custom attribute list
 * and asking the CMS connection to produce the markup for one content item or one user's reviews.
 * Fill runs GetMode first, which reads the query string, the visitor cookie and paths, and then
 * runs BuildOutput, which turns the properties and any posted rating form fields into named
 * attributes. For custom XSLT choices, BuildOutput then transforms the returned XML. Placeholder
 * tokens in the markup are substituted last. Client script registered in OnInit posts AJAX
 * callbacks, which force a fresh Fill through RaiseCallbackEvent. The designer editor and the XSLT
 * converter supply the property-grid choices.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.ComponentModel;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Xml;
    using System.Collections.Specialized;
    using System.IO;
    using System.Drawing.Design;
    using System.Windows.Forms;
    using System.Web.UI.WebControls.WebParts;
    using Jallavik.Cms.Framework.Settings.UrlAliasing;
    using Newtonsoft.Json;
    using Jallavik.Cms.Framework.UI;

    /// <summary>
	/// Displays the user's reviews from the selected review info.
	/// </summary>
	[DefaultProperty("DefaultContentID")]
	[ToolboxData("<{0}:ContentReview runat=server></{0}:ContentReview>")]
	public class ContentReview : EkXsltWebPart, ICallbackEventHandler
	{
        /// <summary>
		/// Default constructor
		/// </summary>
		public ContentReview()
			: base()
		{
			// The base. qualifier calls the base class setter directly and skips this class's
			// override, so setting the starting XSLT name here does not run SetDirty or
			// DesignTimeFill.
			base.DisplayXslt = "Ajax 5 Stars with increments";
		}
		#region Properties
        /// <summary>
        /// The QueryString Parameter to retrieve the UserID from. 
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("userid"),
        Description("The querystring parameter for which to get the user ID. If a value is found in this parameter, it is used, or the UserID property is used. Important: The GetReviews property must be set to User for the control to use this property."),
        TypeConverter(typeof(DynamicUserIDTypeConverter))
        ]
        public string DynamicUserParameter
        {
            get
            {
                return (_DynamicUserParameter);
            }
            set
            {
                // The value is checked by CheckForSpecialChars before it is stored. The property
                // is marked dirty on every assignment, even when the value is unchanged. GetMode
                // reads this name from the query string to override _userid.
                CheckForSpecialChars("DynamicUserParameter", value);
                _DynamicUserParameter = value;
				SetDirty();
            }
        }
        
        /// <summary>
        /// The XSLT to use Parameter to retrieve the xslt from. 
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue("Ajax 5 Stars with increments"),
        Description("The Xslt to use to render the Control (optional)"),
        TypeConverter(typeof(XsltContentReviewTypeConverter)),            
		Personalizable()
		]
		public override string DisplayXslt
        {
            get
            {
                return (_displayXsltValue);
            }
            set
            {
                // Only a real change marks the control dirty and sets DisplayXsltDirty. Assigning
                // the same name again leaves the cached output alone.
                if (_displayXsltValue != value)
                {
                    SetDirty();
                    DisplayXsltDirty = true;
                    _displayXsltValue = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Get or set which review list is returned: None, Content, User
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(ReviewTypes.none),
        Description("This property returns a list of reviews for a content item or a specified user. It is used to decide which type of review information is retrieved by the server control. To display reviews on a page, you must use an XSLT that is set up for displaying reviews.")
        ]
        public ReviewTypes GetReviews
        {
            get
            {
                return (_getreviews);
            }
            set
            {
                // Equal values are ignored, so the design-time preview refreshes only when the
                // review mode really changes.
                if (_getreviews != value)
                {
                    SetDirty();
                    _getreviews = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Returns the minimum count of ratings for a content block before displaying the average rating.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("Sets a minimum number of the reviews and ratings before displaying the average rating.")
        ]
        public int RatingsMinimum
        {
            get
            {
                return (_RatingsMinimum);
            }
            set
            {
                // The value is passed through as the "ratingmin" attribute. How the threshold is
                // applied is left to the rating string builder.
                if (_RatingsMinimum != value)
                {
                    SetDirty();
                    _RatingsMinimum = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Set a specific user id to get all reviews for
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("The user ID for which to get reviews. If left blank, reviews from all users are returned. If a user ID is specified, only reviews for that user are returned. Important: The GetReviews property must be set to User for the control to use this property.")
        ]
        public long UserID
        {
            get
            {
                return (_userid);
            }
            set
            {
                // When GetReviews is user and this stays 0 at run time, BuildOutput sends the
                // logged-in user's ID instead. A numeric query-string value named by
                // DynamicUserParameter overwrites it in GetMode.
                if (_userid != value)
                {
                    SetDirty();
                    _userid = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// The number of reviews to get if the GetReviews property is set to Content or User
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(0),
        Description("The number of reviews to retrieve if the GetReview property is set to Content or User. 0  = unlimited results.")
        ]
        public int MaxReviews
        {
            get
            {
                return (_maxreviews);
            }
            set
            {
                // The value is sent as the "maxreviews" attribute, where 0 means no limit
                // according to the property description.
                if (_maxreviews != value)
                {
                    SetDirty();
                    _maxreviews = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Returns whether or not to have the moderation option show or not
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        DefaultValue(false),
        Description("Setting this property to True allows CMS400.NET users to moderate reviews.")
        ]
        public bool Moderate
        {
            get
            {
                return (_Moderate);
            }
            set
            {
                // Unlike most setters here, this one calls neither SetDirty nor DesignTimeFill.
                // The flag is read at build time for the "moderate" attribute and, inverted, for
                // the [[mod]] token.
                _Moderate = value;
            }
        }

        /// <summary>
        /// Returns the content id
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Editor(typeof(ContentReviewUITypeEditor), typeof(System.Drawing.Design.UITypeEditor)),
        DefaultValue(0),
        Description("Gets or Sets the default content ID for this control. This is the content ID that will be rated if the DynamicParameter does not get a value. (e.g. index.aspx?id=2 will get the value 2 for a DynamicParameter of \"id\", and will review DefaultContentID otherwise.)")
        ]
        public long DefaultContentID
        {
            get
            {
                return (_DefaultContentID);
            }
            set
            {
                // An assignment is ignored when the value is unchanged or when IsValid rejects it,
                // so the previous ID stays in effect.
                if ((value != _DefaultContentID) && (IsValid(value)))
                {
                    SetDirty();
                    _DefaultContentID = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Querystring Parameter
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        TypeConverter(typeof(DynamicContentIDTypeConverter)),
        DefaultValue("None - Use Default"),
        Description("To make this content review control dynamic, select id. When you do, this server control is attached to the content block passed as a URL parameter. When using this control to retrieve a user’s reviews, set this property to UserId to make the user’s ID dynamic.")
        ]
        public string DynamicParameter
        {
            get
            {
                return (_DynamicParameter);
            }
            set
            {
                // The name is validated but does not mark the control dirty. Static treats a blank
                // value, or the converter's second standard value, as meaning no dynamic lookup.
                CheckForSpecialChars("Dynamic Parameter", value);
                _DynamicParameter = value;
            }
        }

        #endregion
        #region Var & Helper Functions
		/// <summary>
        /// Gets the content id
        /// </summary>
        protected long ContentID
        {
            get
            {
                // This is recomputed on every read, so each access may consult the query string
                // again.
                return (GetContentID());
            }
        }

        /// <summary>
        /// Returns whether the control is static or not
        /// </summary>
        protected bool Static
        {
            get
            {
                string sDynamic;
                // The second entry of the converter's standard values is the sentinel that marks
                // the control as non-dynamic. Comparing against it keeps this check in step with
                // the choices the designer offers.
                DynamicContentIDTypeConverter conv = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection aValues = new TypeConverter.StandardValuesCollection(conv.GetStandardValues());
                sDynamic = aValues[1].ToString();

                // Surrounding whitespace is ignored. For example, "  " counts as static, and "id"
                // counts as dynamic unless it equals that sentinel.
                if (((sDynamic == DynamicParameter.Trim()) || (DynamicParameter.Trim() == string.Empty)))
                {
                    return (true);
                }
                else
                {
                    return (false);
                }
            }
        }

        #region Language Functions

        /// <summary>
        /// Set langauge 
        /// </summary>
        protected void SetContentLanguage()
        {
            // A nonzero LanguageID temporarily switches the API language and remembers the
            // previous one in m_LangIDBak, so ResetContentLanguage can restore it after the rating
            // string is built.
            if (this.LanguageID != 0)
            {
                this.m_LangIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = this.LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                // With no language of its own, the control only copies the main API's current
                // language into the support API, and no backup is recorded.
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        /// <summary>
        /// Reset the current language
        /// </summary>
        protected void ResetContentLanguage()
        {
            // Restores only when a backup was taken. A zero backup leaves the current language as
            // it is.
            if (this.m_LangIDBak != 0)
            {
                Connection.api.ContentLanguage = this.m_LangIDBak;
            }
        }

        #endregion

        /// <summary>
        /// Get the Content ID
        /// </summary>
        /// <returns></returns>
        private long GetContentID()
        {
            // Design time and static mode both use DefaultContentID. Only a dynamic control at run
            // time reads the query string.
            if (DesignTime)
            {
                return (DefaultContentID);
            }
            else if (Static)
            {
                return (DefaultContentID);
            }
            else
            {
                return (GetDynamicContentID());
            }
        }

        /// <summary>
        /// Gets the dynamic content id
        /// </summary>
        /// <returns></returns>
        private long GetDynamicContentID()
        {
            try
            {
                // Example: with DynamicParameter "id", "?id=2" yields 2. "?id=abc" fails
                // Convert.ToInt64, and the catch returns DefaultContentID. A missing parameter
                // also returns DefaultContentID.
                if (this.Page.Request.QueryString[this.DynamicParameter] != null)
                {
                    return (Convert.ToInt64(this.Page.Request.QueryString[this.DynamicParameter]));
                }
                else
                {
                    return (this.DefaultContentID);
                }
            }
            catch
            {
                return (this.DefaultContentID);
            }
        }
        /// <summary>
        ///  Placeholder for loading required objects
        /// </summary>
        protected void ReadAll()
        {
        }

        #endregion

        #region Events

        /// <summary>
        /// Raises the System.Web.UI.Control.Init event to initialize the control.
        /// </summary>
        /// <param name="e">An System.EventArgs that contains the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            // Cleared before base.OnInit runs, so the base class sees the flag during its own
            // initialisation.
            DoInitFill = false;
            base.OnInit(e);
            // Scripts are registered only on a normal run-time request. During a callback they are
            // already present on the page.
            if (RunTime && !Page.IsCallback)
            {
                // The shared AJAX script supplies the IAjax object that the callback reference
                // below hands results and errors to.
                API.JS.RegisterJSInclude(this, Cms.CommonApi.Current.ApplicationPath + "/java/ajax.js", "AjaxScript");

                // Register the JavaScript callback 
                string js = Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context",
                "IAjax.DisplayError", false);

                // Register the window-level loader function that invokes the callback
                string functionName = "window._LoadReview" + this.ClientID + " = function(args,context){args=context+args;" + js + "}";

                // Each control gets its own window function named with its ClientID, so several
                // review controls on one page do not clash. The function prefixes args with
                // context before issuing the callback.
                JavaScriptResolver.RegisterJavaScriptBlock(this, functionName, true);

            }
        }
        #endregion

        #region Fill & Output

        /// <summary>
        /// Fills the controls ...
        /// </summary>
        public override void Fill()
        {
            // Output is built only when the control is dirty and CallBackCheck allows it, or when
            // a callback forces it. GetMode must run before BuildOutput because it fills the URL,
            // user, ordering and visitor fields that BuildOutput copies into attributes. SetClean
            // then stops a repeat build in the same request.
            if ((Dirty && CallBackCheck()) || _ExecuteFillOnCallBack)
            {
                GetMode();
                _FillCount++;
                this.ReadAll();
                this.BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Returns the given html unchanged.
        /// </summary>
        public override string Wrap(string Html)
        {
            // Returning the markup unchanged means that ToString gives the same text whether or
            // not WrapMe is set.
            return (Html);
        }

        /// <summary>
        /// Renders output to aspx page
        /// </summary>
        protected override void Render(HtmlTextWriter writer)
        {
            base.Render(writer);
        }

        /// <summary>
        /// Renders output to browser via writer
        /// </summary>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                bool itemMissing = false;
                // Records whether Text was empty before this render, so that text produced during
                // this render can be cleared afterwards.
                if (Text.Trim() == string.Empty)
                {
                    itemMissing = true;
                }

                // Fill may raise after BuildOutput has already swallowed its own exceptions; any
                // exception here writes the error notice and is kept in _Error.
                Fill();
                // Hidden or empty output falls back to the design-time placeholder that names the
                // default content ID.
                if (!Hide && (Text.Trim().Length > 0))
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    writer.Write(DesignTimeParse("ContentReview[ID=" + this.DefaultContentID.ToString() + "]"));
                }
                if (itemMissing)
                {
                    // Clearing here means the next render starts from empty Text and builds again
                    // instead of reusing this request's markup.
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception Exc)
            {
                writer.Write(ErrorNotice);
                _Error = Exc.ToString();
            }
        }

        /// <summary>
        /// Called by Fill() to build the output html.
        /// </summary>
        protected override void BuildOutput()
        {
            // Building happens only when Text is empty. Text that is already set is kept as is,
            // which is why RenderContents clears it after rendering.
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // build the output
                    if (!DesignTime)
                    {
                        // The content language is switched before any API reads and is restored by
                        // ResetContentLanguage near the end of the run-time branch.
                        SetContentLanguage();
                        string apppath = Connection.api.AppPath;
                        #region Setting Custom Attributes
                        // The "xslt" attribute is set only for the six built-in display names,
                        // compared in lowercase. A custom XSLT path is not sent and is applied
                        // later through GetDisplayString instead.
                        if (DisplayXslt.ToLower() == "ajax 5 stars" || DisplayXslt.ToLower() == "ajax 5 stars with increments"
                            || DisplayXslt.ToLower() == "5 stars" || DisplayXslt.ToLower() == "5 stars with increments"
                            || DisplayXslt.ToLower() == "review list" || DisplayXslt.ToLower() == "ajax 5 stars comment")
                        {
                            if (this.calCustom["xslt"].DoesAtrributeExist == false)
                            {
                                this.calCustom.Add("xslt");
                            }
                            this.calCustom["xslt"].Value = this.DisplayXslt;
                        }
                    }
                    else
                    {
                        // The design-time branch sets the same "xslt" attribute but does not
                        // change the content language.
                        if (DisplayXslt.ToLower() == "ajax 5 stars" || DisplayXslt.ToLower() == "ajax 5 stars with increments"
                            || DisplayXslt.ToLower() == "5 stars" || DisplayXslt.ToLower() == "5 stars with increments" 
                            || DisplayXslt.ToLower() == "review list" || DisplayXslt.ToLower() == "ajax 5 stars comment")
                        {
                            if (this.calCustom["xslt"].DoesAtrributeExist == false)
                            {
                                this.calCustom.Add("xslt");
                            }
                            this.calCustom["xslt"].Value = this.DisplayXslt;
                        }
                    }

                    // Each attribute is added only when absent and then overwritten. This keeps
                    // one entry per name across repeated builds on the same list.
                    if (this.calCustom["userid"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("userid");
                    }
                    this.calCustom["userid"].Value = this._userid;

                    if (this.calCustom["getreviews"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("getreviews");
                    }
                    // For an int-based enum, GetHashCode returns the underlying value, so none,
                    // content and user are sent as 0, 1 and 2.
                    this.calCustom["getreviews"].Value = this._getreviews.GetHashCode();

                    // In user mode at run time, a zero user ID is replaced with the logged-in
                    // user's ID.
                    if ((this._getreviews == ReviewTypes.user) && (this._userid == 0) && (!DesignTime))
                        this.calCustom["userid"].Value = Connection.UserID();

                    if (this.calCustom["maxreviews"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("maxreviews");
                    }
                    this.calCustom["maxreviews"].Value = this._maxreviews;

                    if (this.calCustom["moderate"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("moderate");
                    }
                    this.calCustom["moderate"].Value = this._Moderate;

                    if (this.calCustom["visitorid"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("visitorid");
                    }
                    // The visitor ID comes from the ekContentRatingID cookie, or from a new GUID,
                    // as set up in GetMode.
                    this.calCustom["visitorid"].Value = this.visitorid;
                    
                    if (this.calCustom["ratingmin"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("ratingmin");
                    }
                    this.calCustom["ratingmin"].Value = this._RatingsMinimum;

                    if (this.calCustom["orderby"].DoesAtrributeExist == false)
                    {
                        this.calCustom.Add("orderby");
                    }
                    this.calCustom["orderby"].Value = this._orderby;

                    // Posted fields are named with the ClientID as a prefix, for example
                    // "cr1_rating", "cr1_ratingid" and "cr1_actualValue" for ClientID "cr1". A
                    // non-numeric rating or rating ID makes Convert.ToInt32 throw, which ends in
                    // the final catch below.
                    if (this.FormSubmitted() == true)
                    {
                        this.calCustom.Add("postback");
                        this.calCustom["postback"].Value = true;

                        if (this.Page.Request.Form[this.ClientID + "_rating"] != null)
                        {
                            this.calCustom.Add("rating");
                            this.calCustom["rating"].Value = Convert.ToInt32(this.Page.Request.Form[this.ClientID + "_rating"]);
                        }
                        if (this.Page.Request.Form[this.ClientID + "_ratingid"] != null)
                        {
                            this.calCustom.Add("ratingid");
                            this.calCustom["ratingid"].Value = Convert.ToInt32(this.Page.Request.Form[this.ClientID + "_ratingid"]);
                        }
                        if (this.Page.Request.Form[this.ClientID + "_actualValue"] != null)
                        {
                            this.calCustom.Add("review");
                            this.calCustom["review"].Value = this.Page.Request.Form[this.ClientID + "_actualValue"].ToString();
                        }
                    }
                    #endregion
                    // The attribute list is passed by ref. Its "xml" and "xsl" entries are read
                    // back below, after this call.
                    Text = Connection.GetContentRatingString(this.ContentID, this.ClientID, this._displaymode, this._urlpath, this._urlparams, ref this.calCustom);
                    if (!DesignTime)
                    {
                        // load the review
                        try
                        {
                            string xmlstr = "";
                            if (this.calCustom["xml"].DoesAtrributeExist)
                            {
                                xmlstr = this.calCustom["xml"].Value.ToString();
                            }
                            if (xmlstr.Trim().Length > 0)
                            {
                                // A blank or malformed XML string leaves _Doc as it was, because
                                // load errors here are ignored.
                                _Doc.LoadXml(xmlstr);
                            }
                        }
                        catch
                        {
                        }

                        // load the xslt
                        try
                        {
                            string xslstr = "";
                            if (this.calCustom["xsl"].DoesAtrributeExist)
                            {
                                xslstr = this.calCustom["xsl"].Value.ToString();
                            }
                            if (xslstr.Trim().Length > 0)
                            {
                                _XsltDoc.LoadXml(xslstr);
                            }
                        }
                        catch
                        {
                        }
                        // Only non-built-in XSLT choices replace the markup with the transformed
                        // result of _Doc and _XsltDoc.
                        if (DisplayXslt.ToLower() != "ajax 5 stars" && DisplayXslt.ToLower() != "ajax 5 stars with increments"
                            && DisplayXslt.ToLower() != "5 stars" && DisplayXslt.ToLower() != "5 stars with increments" 
                            && DisplayXslt.ToLower() != "review list" && DisplayXslt.ToLower() != "ajax 5 stars comment")
                        {
                            Text = GetDisplayString();
                        }
                        // Without a content ID, output is suppressed unless reviews are listed by
                        // user, since user mode does not need a content item.
                        if ((this.GetContentID() == 0) && this._getreviews != ReviewTypes.user)
                        {
                            this.Text = "";
                        }
                        this.ResetContentLanguage();
                    }
                    else
                    {
                        if (DesignTime)
                        {
                            if (DisplayXslt.ToLower() != "ajax 5 stars" && DisplayXslt.ToLower() != "ajax 5 stars with increments"
                            && DisplayXslt.ToLower() != "5 stars" && DisplayXslt.ToLower() != "5 stars with increments"
                            && DisplayXslt.ToLower() != "review list" && DisplayXslt.ToLower() != "ajax 5 stars comment")
                            {
                                Text = GetDisplayString();
                            }
                        }
                    }
                    // Tokens are replaced after the output has been chosen, so both built-in
                    // markup and custom XSLT output get them. [[mod]] receives the inverse of
                    // Moderate, for example "False" when Moderate is true. [[userquicklink]] is
                    // the site path plus the user's alias, or just the site path when no alias
                    // applies.
                    Text = Text.Replace("[[ekcontentid]]", ContentID.ToString());
                    Text = Text.Replace("[[ekkey]]", this.ClientID);
                    Text = Text.Replace("[[ekapppath]]", this._applpath);
                    Text = Text.Replace("[[ekimgpath]]", this._imgpath);
                    Text = Text.Replace("[[authreq]]", this._authreq.ToString());
                    Text = Text.Replace("[[mod]]", (!this._Moderate).ToString());
                    Text = Text.Replace("[[eksitepath]]", this._sitePath);
                    Text = Text.Replace("[[userquicklink]]", this._sitePath + this.GetUserAlias(Connection.UserID()));

                }
                catch (WsDneException)
                {
                    // A missing-item exception and a null reference both show the placeholder
                    // without recording an error. Any other exception adds an error suffix and
                    // stores the details in _Error.
                    Text = DesignTimeParse("ContentReview[ID=" + this.DefaultContentID + "]");
                }
                catch (System.NullReferenceException)
                {
                    Text = DesignTimeParse("ContentReview[ID=" + this.DefaultContentID + "]");
                }
                catch(Exception Exc)
                {
                    Text = DesignTimeParse("ContentReview[ID=" + this.DefaultContentID + "] - error occured");
                    _Error = Exc.ToString();
                }
            }
        }

        /// <summary>
        /// Returns the rendered text of the control
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // WrapMe starts as true, and Wrap returns its input unchanged, so both branches
            // produce the same string.
            if (this.WrapMe)
            {
                return (Wrap(Text));
            }
            else
            {
                return (Text);
            }
        }
        #endregion

        #region XML
        /// <summary>
        /// Returns an existing xml document or creates a new one if it doesn't exist.
        /// </summary>
        protected override void CreateXml()
        {
            // At design time an empty document is returned and no data is fetched.
            if (DesignTime)
            {
                _Doc = new XmlDocument();
                return;
            }
            // The build runs only when no XML is loaded yet. Fill fills the attribute list first,
            // and then its "xml" entry is parsed. If that entry is absent, the empty string makes
            // LoadXml throw, and the details are kept in _Error.
            if (_Doc.InnerXml == "")
            {
                // get the output data
                this.Fill();
                try
                {
                    string xmlstr = "";
                    if (this.calCustom["xml"].DoesAtrributeExist)
                    {
                        xmlstr = this.calCustom["xml"].Value.ToString();
                    }
                    _Doc.LoadXml(xmlstr);
                }
                catch (Exception Exc)
                {
                    _Error = Exc.ToString();
                }
            }
        }

        /// <summary>
        /// Utilizes the current xml doc.
        /// </summary>
        public override XmlDocument XmlDoc
        {
            get
            {
                // Outside run time the document is set to null, so design-time callers always
                // receive null.
                if (RunTime)
                {
                    this.CreateXml();
                }
                else
                {
                    this._Doc = null;
                }
                return (this._Doc);
            }
            set
            {
                // Assigning a document marks the control dirty, so the next Fill rebuilds the
                // output.
                SetDirty();
                this._Doc = value;
            }
        }

        #endregion

        #region Misc functions
        /// <summary>
        /// Checks the mode to see if special handling is needed on the page
        /// </summary>
        private void GetMode()
        {
            if (!DesignTime)
            {
                // Captures the request URL, query string and API paths that BuildOutput passes to
                // the rating string builder and uses for token replacement.
                this._urlpath = this.Context.Request.ServerVariables["URL"];
                this._urlparams = this.Context.Request.QueryString;
                this._applpath = Connection.api.ApplicationPath;
                this._imgpath = Connection.api.AppImgPath;
                // A non-empty parameter name with a matching query value overrides UserID for this
                // request. An empty name turns the override off.
                if (_DynamicUserParameter != "")
                {
                    //get userid from querystring 
                    if (this.Page.Request.QueryString[_DynamicUserParameter] != null)
                    {
                        this._userid = Convert.ToInt64(this.Page.Request.QueryString[_DynamicUserParameter]);
                    }
                }                
                if (this.Page.Request.QueryString["orderby"] != null)
                    this._orderby = this.Page.Request.QueryString["orderby"].ToString();

                // A first visit that is not a postback gets a new visitor ID: a GUID with its
                // dashes removed, which is 32 hex characters. It is stored in a cookie that does
                // not expire, marked HttpOnly when the request info provider asks for it.
                if (this.Page.Request.Cookies["ekContentRatingID"] == null && !this.Page.IsPostBack)
                {
                    this.visitorid = Guid.NewGuid().ToString().Replace("-", "");

                    if (Cms.ObjectFactory.GetRequestInfoProvider().GetRequestInformation().HttpOnly)
                    {
                        this.Page.Response.Cookies.Add(new System.Web.HttpCookie("ekContentRatingID", this.visitorid) { HttpOnly = true });
                    }
                    else
                    {
                        this.Page.Response.Cookies.Add(new System.Web.HttpCookie("ekContentRatingID", this.visitorid));
                    }
                    this.Page.Response.Cookies["ekContentRatingID"].Expires = DateTime.MaxValue;
                }
                else
                {
                    try
                    {
                        // On a postback without the cookie, the indexer returns null and reading
                        // Value throws. The catch leaves the visitor ID empty.
                        this.visitorid = this.Page.Request.Cookies["ekContentRatingID"].Value;
                    }
                    catch
                    {
                        this.visitorid = string.Empty;
                    }
                }
            }
            // Display mode is "search" only when the g parameter equals "search" in any letter
            // case. It is empty otherwise, including at design time.
            if (!DesignTime && this.Page.Request.QueryString["g"] != null)
            {
                string vartest = this.Page.Request.QueryString["g"].ToString().ToLower();
                if (vartest == "search")
                {
                    this._displaymode = "search";
                }
                else
                {
                    this._displaymode = "";
                }
            }
            else
            {
                this._displaymode = "";
            }
        }
        /// <summary>
        /// Detects if the form was submitted or not
        /// </summary>
        /// <returns></returns>
        private bool FormSubmitted()
        {
            bool wasSubmitted = false;
            string tmpVar = this.ClientID + "_wasSubmitted";
            // A form counts as submitted only on a postback whose "<ClientID>_wasSubmitted" field
            // is present and non-empty, so another control's postback does not post a rating here.
            if (this.Page.IsPostBack && this.Page.Request.Form[tmpVar] != null && this.Page.Request.Form[tmpVar].ToString() != "")
            {
                wasSubmitted = true;
            }
            return wasSubmitted;
        }
        /// <summary>
        /// Gets the user alias from the User ID.
        /// </summary>
        /// <returns></returns>
        private string GetUserAlias(long userId)
        {
            string returnValue = "";
            Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasSettings settings = (new AliasSettingsManager().Get());
            // An alias is looked up only when both site-wide aliasing and user aliasing are
            // enabled. Otherwise, and when no alias is found, the result is an empty string.
            if (settings.IsAliasingEnabled && settings.IsUserAliasingEnabled)
            {
                Jallavik.Cms.Settings.UrlAliasing.DataObjects.AliasData aliasData = (new AliasManager().GetAlias(userId, 0, Jallavik.Cms.Common.EkEnumeration.TargetType.User));
                if (aliasData != null && !string.IsNullOrEmpty(aliasData.Alias))
                {
                    returnValue = aliasData.Alias;
                }
            }
            return returnValue;
        }
        #endregion
        #region Callback methods
        /// <summary>
        /// Returns the result of the callback
        /// </summary>
        /// <returns></returns>
        public string GetCallbackResult()
        {
            // ASP.NET calls this after RaiseCallbackEvent and returns the stored text to the
            // client's IAjax.DisplayResult.
            return (this._callbackresult);
        }

        /// <summary>
        /// Server event handler to get the callback data
        /// </summary>
        /// <param name="eventArgs">Passed in Argument</param>
        public void RaiseCallbackEvent(String eventArgs)
        {
            this._callbackresult = "";
            // Forcing the build flag lets Fill run even when the control is not dirty. Fill only
            // rebuilds when Text is empty, and the markup it leaves in Text becomes the callback
            // result.
            this._ExecuteFillOnCallBack = true;
            this.Fill();
            this._callbackresult = this.Text;
            this.callbackwrap = false;
        }
        #endregion
        
        #region Private Variables
		private string _DynamicParameter = "";
        private long _DefaultContentID;
        private bool _Moderate;
        /// <summary>
        /// This is the shared attribute bag. BuildOutput fills it, the rating string builder reads
        /// and extends it by ref, and CreateXml and BuildOutput read its "xml" and "xsl" entries.
        /// </summary>
        private Jallavik.Cms.CustomAttributeList calCustom = new Jallavik.Cms.CustomAttributeList();
        private string _displaymode = "";
        private string _urlpath = "";
        private NameValueCollection _urlparams = new NameValueCollection();
        /// <summary>
        /// The anonymous visitor identifier. GetMode takes it from the ekContentRatingID cookie or
        /// from a new GUID.
        /// </summary>
        private string visitorid = "";
        private int _RatingsMinimum;
        /// <summary>
        /// By default, a "userid" query value overrides UserID.
        /// </summary>
        private string _DynamicUserParameter = "userid";
        private bool WrapMe = true;
        #endregion
        #region Constants
            /// <summary>
            /// The underlying values 0, 1 and 2 are what BuildOutput sends in the "getreviews"
            /// attribute.
            /// </summary>
            public enum ReviewTypes : int
        {
            none = 0,
            content = 1,
            user = 2
        }
        #endregion
        #region Public Variables
        
        /// <summary>
        /// Starts as none, which is 0, matching the property's default value.
        /// </summary>
        private ReviewTypes _getreviews = 0;
        private int _maxreviews = 0;
        private long _userid;
        /// <summary>
        /// Holds the API language saved by SetContentLanguage. Zero means there is nothing to
        /// restore.
        /// </summary>
        private int m_LangIDBak = 0;

        private bool _authreq;
        private string _applpath = "";
        private string _imgpath = "";
        private string _orderby = "";
        #endregion
        #region Callback Methods
        /// <summary>
        /// Set by RaiseCallbackEvent so that Fill rebuilds during a callback regardless of the
        /// dirty state.
        /// </summary>
        bool _ExecuteFillOnCallBack = false;
        private string _callbackresult = "";
        #endregion

        System.Drawing.Color _graphBarColor = System.Drawing.Color.LightBlue;
    
    }

    /// <summary>
    /// Overrides the Editor for Content picking
    /// </summary>
    public class ContentReviewUITypeEditor : UITypeEditor
    {
        /// <summary>
        /// Overrides the Edit given value
        /// </summary>
        /// <param name="context">The Content</param>
        /// <param name="provider">The service provider</param>
        /// <param name="value">Previous value</param>
        /// <returns>The result of the edit</returns>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // Without a context, a provider or a target instance, the incoming value is returned
            // unchanged.
            if (context != null && provider != null)
            {
                if (context.Instance != null)
                {
                    ContentReview rnl = (ContentReview)context.Instance;
                    // The picker opens in language 1033 unless the control has its own language
                    // set.
                    int s_LangID = 1033;
                    if (rnl.LanguageID != 0)
                    {
                        s_LangID = rnl.LanguageID;
                    }
                    CmsExplorer ux = new CmsExplorer(DisplayType.Folder, value, s_LangID);
                    if (ux.ShowDialog() == DialogResult.OK)
                    {
                        // A selected ID of 0 keeps the previous value, so cancelling a choice
                        // within the dialog does not clear the content ID.
                        long i = ux.GetSelectedID();
                        if (i != 0)
                        {
                            value = i;
                        }
                        // The dialog's language is copied back only when the control already had a
                        // language. Otherwise the control's Language is set to 0.
                        if ((ux.LanguageID > 0) && (rnl.LanguageID != 0))
                        {
                            rnl.LanguageID = ux.LanguageID;
                        }
                        else
                        {
                            rnl.Language = 0;
                        }
                    }
                    // The dialog is disposed whether or not the user confirmed.
                    ux.Dispose();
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

        /// <summary>
        /// Returns the style we're using
        /// </summary>
        /// <param name="context">The content</param>
        /// <returns>The edit style chosen</returns>
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // A modal dialog is offered only when editing an actual control instance. Otherwise
            // the base style is used.
            if (context != null)
            {
                if (context.Instance != null)
                {
                    return (UITypeEditorEditStyle.Modal);
                }
                else
                {
                    return (base.GetEditStyle(context));
                }
            }
            else
            {
                return (base.GetEditStyle(context));
            }
        }
    }

    /// <summary>
    /// Xslt type converter
    /// </summary>
    internal class XsltContentReviewTypeConverter : DynamicParameterTypeConverter
    {
        /// <summary>
        /// Return the available viewtypes
        /// </summary>
        /// <param name="context">The type descriptor context</param>
        /// <returns>A converter containing the values to choose from</returns>
        public override TypeConverter.StandardValuesCollection GetStandardValues(ITypeDescriptorContext context)
        {
            // The first six names match, in lowercase, the built-in displays that BuildOutput
            // sends as the "xslt" attribute. Any other value, such as a custom path, is handled
            // through GetDisplayString.
            return (new TypeConverter.StandardValuesCollection(new string[] { "Ajax 5 Stars", "Ajax 5 Stars Comment", "Ajax 5 Stars with increments", "5 Stars" ,"5 Stars with increments","Review List", "(Path To Custom Xslt)" }));
        }
    }
}
