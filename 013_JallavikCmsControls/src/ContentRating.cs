/*
 * Renders a content-rating widget for one content item as a web control, and provides a
 * design-time editor for choosing that item. Designer-facing properties store layout options and
 * label text, mostly in a shared ContentRatingLabels object. Each layout setter calls SetDirty and
 * DesignTimeFill. At render time, RenderContents calls Fill, which runs BuildOutput only while
 * Dirty is set and CallBackCheck passes. BuildOutput resolves the content ID, localizes the labels
 * and asks Connection to build the rating markup; Wrap then places that markup in a toolbar menu.
 * ContentRatingUITypeEditor opens a CmsExplorer dialog so a designer can pick the DefaultContentID
 * value.
 */
namespace Jallavik.Cms.Controls
{
    using System;
    using System.Drawing;
    using System.Drawing.Design;
    using System.ComponentModel;
    using System.Web.UI;

    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using static Jallavik.Cms.ContentAPI;
    using Jallavik.Cms.API.Content;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.ToolBar;

    /// <summary>
    /// This control allows you to collect ratings on stuff.
    /// You can attach it to a "ContentID" and it will populate a Content Rating for you
    /// </summary>
    [ToolboxData("<{0}:ContentRating runat=server></{0}:ContentRating>"), DefaultProperty("DefaultContentID")]
    public class ContentRating : EkWebControl
    {
        /// <summary>
        /// Query-string key that holds the content ID; when it is blank, or equals the converter's
        /// second standard value, the control uses DefaultContentID instead.
        /// </summary>
        private string _DynamicParameter = "";
        private long _DefaultContentID = 0;
        /// <summary>
        /// ToString reads this flag; it starts true and nothing in this class assigns it again, so
        /// ToString wraps unless it is changed.
        /// </summary>
        private bool WrapMe = true;
        private int _Padding = 10;
        /// <summary>
        /// Single label holder shared by every label property; BuildOutput localizes it in place
        /// and then passes this same instance to BuildContentRatingInput.
        /// </summary>
        private ContentRatingLabels _Labels = new ContentRatingLabels();
        private Jallavik.Cms.ContentAPI.RatingGraphDisplayType _initialGraphDisplay;
        private Jallavik.Cms.ContentAPI.RatingGraphDisplayType _completeGraphDisplay;
        private System.Drawing.Color _graphBarColor = Color.LightBlue;

        /// <summary>
        /// Layout of the rating graph shown before the user rates; BuildOutput passes it through to
        /// BuildContentRatingInput.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(RatingGraphDisplayType.None), Description("Described the layout manner which the graph is displayed to a user before content rating. The graph will be displayed to the right of the dialog in the event of Horizontal, below in the case of Verical, and not displayed in the case of None.")]
        public RatingGraphDisplayType InitialGraphDisplay
        {
            get
            {
                return _initialGraphDisplay;
            }
            set
            {
                if (_initialGraphDisplay != value)
                {
                    // SetDirty runs before the field changes and DesignTimeFill after it, so any
                    // refresh DesignTimeFill starts already sees the new value. The same order is
                    // used in every setter below that guards on a change.
                    this.SetDirty();
                    this._initialGraphDisplay = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Same pattern as InitialGraphDisplay, but for the graph shown after a rating has been
        /// submitted.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(RatingGraphDisplayType.None), Description("Described the layout manner which the graph is displayed to a user after content rating. The graph will be displayed to the right of the dialog in the event of Horizontal, below in the case of Verical, and not displayed in the case of None.")]
        public RatingGraphDisplayType CompleteGraphDisplay
        {
            get
            {
                return _completeGraphDisplay;
            }
            set
            {
                if (_completeGraphDisplay != value)
                {
                    this.SetDirty();
                    this._completeGraphDisplay = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or gets the label displayed to a user thanking them for their content rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_rated"), Description("The label displayed to a user thanking them for their content rating. Defaults to \"Thank you for your feedback.\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string AlreadyRatedMessage
        {
            get
            {
                return _Labels.AlreadyRatedMessage;
            }
            set
            {
                // Unlike most label setters, this one stores the value without an equality check,
                // SetDirty or DesignTimeFill. Changing it does not, by itself, start a refresh.
                _Labels.AlreadyRatedMessage = value;
            }
        }

        /// <summary>
        /// Sets or gets the label for a content with a Bad Rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_bad"), Description("The label corresponding to a \"Bad\" content rating. This defaults to \"Poor\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string BadLabel
        {
            get
            {
                return _Labels.BadLabel;
            }
            set
            {
                // The equality guard skips SetDirty and DesignTimeFill when the same text is
                // assigned again.
                if (_Labels.BadLabel != value)
                {
                    this.SetDirty();
                    _Labels.BadLabel = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or gets the label above the number of characters left
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_chars"), Description("Sets or gets the label for the number of additional characters a user may enter into the comment. The default is Characters Remaining:"), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string CharsRemainingLabel
        {
            get
            {
                return _Labels.CharsRemainingLabel;
            }
            set
            {
                if (_Labels.CharsRemainingLabel != value)
                {
                    this.SetDirty();
                    _Labels.CharsRemainingLabel = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or gets the message displayed to a user when they need to enable cookies
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_cook"), Description("The message that appears when a user needs to enable cookies on their system. The default is: \"We're sorry, but you must enable cookies in your browser to rate this content.\""), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string CookiesRequiredMessage
        {
            get
            {
                return _Labels.CookiesRequiredMessage;
            }
            set
            {
                if (_Labels.CookiesRequiredMessage != value)
                {
                    this.SetDirty();
                    _Labels.CookiesRequiredMessage = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the label displayed above the star rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_feed"), Description("The label corresponding to how the user would rate the content block. Defaults to \"How would you rate the usefullness of this content?\""), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string FeedbackHeader
        {
            get
            {
                return _Labels.FeedbackHeader;
            }
            set
            {
                if (_Labels.FeedbackHeader != value)
                {
                    this.SetDirty();
                    _Labels.FeedbackHeader = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or gets the label for a content with a Good Rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_good"), Description("The label corresponding to a \"Good\" content rating. This defaults to \"Ouotstanding\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string GoodLabel
        {
            get
            {
                return _Labels.GoodLabel;
            }
            set
            {
                if (_Labels.GoodLabel != value)
                {
                    this.SetDirty();
                    _Labels.GoodLabel = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or Sets the label displayed above the content rating graph
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_lvl"), Description("The label corresponding to a \"Good\" content rating. This defaults to \"Ouotstanding\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string RatingLevelLabel
        {
            get
            {
                return _Labels.RatingLevelLabel;
            }
            set
            {
                if (_Labels.RatingLevelLabel != value)
                {
                    this.SetDirty();
                    _Labels.RatingLevelLabel = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or Sets the Thank you message displayed to a user after they have submitted a content rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_thnk"), Description("The label displayed to a user thanking them for their content rating. Defaults to \"Thank you for your feedback.\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string ThankYouMessage
        {
            get
            {
                return _Labels.ThankYouMessage;
            }
            set
            {
                // Stored directly with no dirty marking or design-time refresh, the same as
                // AlreadyRatedMessage.
                _Labels.ThankYouMessage = value;
            }
        }

        /// <summary>
        /// Gets or Sets the label to display above total ratings.
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_ttl"), Description("The label that appears below the graph, and lists the number of rating submissions received. The default is: \"Total Ratings\""), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string TotalRatingsLabel
        {
            get
            {
                return _Labels.TotalRatingsLabel;
            }
            set
            {
                // Also stored directly, without SetDirty or DesignTimeFill.
                _Labels.TotalRatingsLabel = value;
            }
        }

        /// <summary>
        /// Gets or Sets the label for the text-box users comment on thing.
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_cmnt"), Description("The label corresponding to why the user rated content the way they did. Defaults to \"Tell us why you rated the content this way\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string UserCommentsHeader
        {
            get
            {
                return _Labels.UserCommentsHeader;
            }
            set
            {
                if (_Labels.UserCommentsHeader != value)
                {
                    this.SetDirty();
                    _Labels.UserCommentsHeader = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the message displayed to a user who does not select a value prior to submitting their content rating
        /// </summary>
        [Bindable(true), Category("Jallavik Labels"), DefaultValue("res_ctrt_vld"), Description("The label displayed to the user when they try to submit a content rating without selecting a value of 1-9. Defaults to \"Please select a rating before submitting your feedback.\"."), TypeConverter(typeof(LocalizablePropTypeConverter))]
        public string ValidationMessage
        {
            get
            {
                return _Labels.ValidationMessage;
            }
            set
            {
                if (_Labels.ValidationMessage != value)
                {
                    this.SetDirty();
                    _Labels.ValidationMessage = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets the default content ID which will be rated.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(0), Description("Gets or Sets the Default ContentID for this Control. This is the ContentID that will be displayed if the DynamicParameter does not get a value. (e.g. index.aspx?id=2 will get the value 2 for a DynamicParameter of \"id\", and will display DefaultContentID otherwise.)"), Editor(typeof(ContentRatingUITypeEditor), typeof(UITypeEditor))]
        public long DefaultContentID
        {
            get
            {
                return _DefaultContentID;
            }
            set
            {
                // Values that equal the current ID, or that IsValid rejects, are ignored without
                // any error, and the old ID stays in place.
                if (value != _DefaultContentID && IsValid(value))
                {
                    this.SetDirty();
                    _DefaultContentID = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets how much padding to provide content rating.
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue(10), Description("Padding, in pixels, to be applied between the content rating input and display graph.")]
        public int Padding
        {
            get
            {
                return _Padding;
            }
            set
            {
                // Passed unchanged to BuildContentRatingInput as the spacing between the rating
                // input and the graph. No range check is made here.
                if (value != _Padding)
                {
                    this.SetDirty();
                    _Padding = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Sets or gets a color for the content rating control graph
        /// </summary>
        [Category("Jallavik"), Bindable(true), DefaultValue(typeof(Color), "LightBlue"), Description("The color of the bars in the Content Rating bar graph.")]
        public Color GraphBarColor
        {
            get
            {
                return _graphBarColor;
            }
            set
            {
                // Color comparison uses Color's own equality, so assigning the same color again
                // does not mark the control dirty.
                if (_graphBarColor != value)
                {
                    this.SetDirty();
                    _graphBarColor = value;
                    this.DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// This parameter is used to parse the query string.  The content id will dynamically be read from the query string based on
        /// the value passed
        /// </summary>
        [Bindable(true), Category("Jallavik"), DefaultValue("None - Use Default"), Description("Gets or Sets the QueryString parameter to read a Content ID dynamically. Set to \"Use Default\" if you wish to always display the default ContentID (static.)"), TypeConverter(typeof(DynamicContentIDTypeConverter))]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // CheckForSpecialChars runs before the assignment, so if it throws, the old
                // parameter is kept. This setter does not call SetDirty, so changing the parameter
                // does not force a rebuild by itself.
                CheckForSpecialChars("DynamicParameter", value);
                _DynamicParameter = value;
            }
        }

        /// <summary>
        /// Gets content ID
        /// </summary>
        protected long ContentID
        {
            // Recomputed on each read with no caching; at run time that means a fresh query-string
            // lookup every time.
            get
            {
                return GetContentID();
            }
        }

        /// <summary>
        /// Gets whether the content ID is static or dynamic
        /// </summary>
        protected bool Static
        {
            get
            {
                // A new converter is created on every read just to get its standard values. Index
                // 1 of that collection is the entry that means "use the default ID".
                DynamicContentIDTypeConverter conv = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection val = new TypeConverter.StandardValuesCollection(conv.GetStandardValues());

                // The parameter is trimmed before both comparisons. A whitespace-only parameter
                // therefore counts as empty and makes the ID static.
                if (val[1].ToString() == DynamicParameter.Trim() || DynamicParameter.Trim() == string.Empty)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        /// <summary>
        /// Gets a content ID
        /// </summary>
        /// <returns></returns>
        private long GetContentID()
        {

            // In the designer there is no request to read, so the static DefaultContentID is used;
            // the query string is read only at run time for a non-static control.
            if (DesignTime == true || Static == true)
            {
                return DefaultContentID;
            }
            else
            {
                return GetDynamicContentID();
            }
        }

        /// <summary>
        /// Gets a content ID
        /// </summary>
        /// <returns></returns>
        private long GetDynamicContentID()
        {
            try
            {
                // Example: with DynamicParameter "id" and a request for index.aspx?id=2, the
                // result is 2; if the id key is missing, the result is DefaultContentID.
                if (Page.Request.QueryString[DynamicParameter] != null)
                {
                    // Convert.ToInt64 throws on text such as "abc" or on a number beyond the long
                    // range; the catch below turns both into DefaultContentID.
                    return System.Convert.ToInt64(Page.Request.QueryString[DynamicParameter]);
                }
                else
                {
                    return DefaultContentID;
                }
            }
            catch
            {
                // Any failure while reading the request, including a bad number, falls back to the
                // configured default rather than failing the render.
                return DefaultContentID;
            }
        }

        /// <summary>
        /// Localize public member strings.
        /// </summary>
        /// <param name="labels"></param>
        private void LocalizeLabels(ContentRatingLabels labels)
        {
            // The argument is _Labels itself, so each label is read, passed through LocalizeString
            // and written back into the same object, one property at a time.
            _Labels.AlreadyRatedMessage = LocalizeString(labels.AlreadyRatedMessage);
            _Labels.BadLabel = LocalizeString(labels.BadLabel);
            _Labels.CharsRemainingLabel = LocalizeString(labels.CharsRemainingLabel);
            _Labels.CookiesRequiredMessage = LocalizeString(labels.CookiesRequiredMessage);
            _Labels.FeedbackHeader = LocalizeString(labels.FeedbackHeader);
            _Labels.GoodLabel = LocalizeString(labels.GoodLabel);
            _Labels.RatingLevelLabel = LocalizeString(labels.RatingLevelLabel);
            _Labels.ThankYouMessage = LocalizeString(labels.ThankYouMessage);
            _Labels.TotalRatingsLabel = LocalizeString(labels.TotalRatingsLabel);
            _Labels.UserCommentsHeader = LocalizeString(labels.UserCommentsHeader);
            _Labels.ValidationMessage = LocalizeString(labels.ValidationMessage);
        }

        /// <summary>
        /// Reads all of the contents of the control.
        /// </summary>
        protected void ReadAll()
        {
        }

        /// <summary>
        /// Overrides fill to account for any non-stored values.
        /// </summary>
        public override void Fill()
        {

            // Output is rebuilt only while the control is dirty and CallBackCheck allows it.
            // Otherwise the Text left by an earlier build stays as it is.
            if (Dirty == true && CallBackCheck())
            {
                // Counts the rebuilds that actually ran; it is not incremented when the dirty
                // check skips the fill.
                _FillCount++;
                ReadAll();
                // ReadAll is empty, so BuildOutput does all the work here. SetClean comes last, so
                // a BuildOutput that throws leaves the control still marked dirty.
                BuildOutput();
                this.SetClean();
            }
        }

        /// <summary>
        /// Wraps the HTML in the toolbar menu.
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {

            string _Content;
            // Only at run time is the markup placed in a toolbar menu; in the designer the HTML is
            // returned unchanged.
            if (this.RunTime)
            {
                try
                {
                    EkWebMenu _webMenu = (EkWebMenu)Connection.api.CreateToolbarObj();

                    _webMenu.MenuContent.Append(Html);
                    // The title joins host, URL, ClientID and ID with no separator. For example,
                    // host "a", URL "/p.aspx", ClientID "c1" and ID "r" give "a/p.aspx c1r"
                    // without the space, that is "a/p.aspxc1r".
                    _webMenu.ObjectInformation.ObjectTitle = Context.Request.ServerVariables["HTTP_HOST"] + Context.Request.ServerVariables["URL"] + ClientID + ID;
                    _webMenu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                    _webMenu.DisplayType.DisplayType = _webMenu.DisplayType.ContentRating;
                    // ContentID is evaluated again here, so the menu uses the same query-string
                    // result that BuildOutput used, as long as the request has not changed.
                    _webMenu.ObjectInformation.ObjectId = ContentID;
                    _Content = _webMenu.Render().ToString();
                }
                catch
                {
                    // If the toolbar cannot be created or rendered, the bare rating HTML is
                    // returned, so the widget still appears without its menu.
                    _Content = Html;
                }
            }
            else
            {
                return Html;
            }

            return _Content;
        }

        /// <summary>
        /// Renders contents.
        /// </summary>
        /// <param name="writer"></param>
        protected override void RenderContents(HtmlTextWriter writer)
        {
            try
            {
                // Records whether Text was empty before Fill. Only Text built during this render
                // is cleared afterwards; Text that was set beforehand is kept.
                bool _ClearText = false;
                if (Text.Trim() == String.Empty)
                {
                    _ClearText = true;
                }
                Fill();

                // When the control is hidden, or the build left no text, a "ContentRating[ID=n]"
                // placeholder goes through DesignTimeParse instead of the wrapped markup.
                if (Hide == false && Text.Trim().Length > 0)
                {
                    writer.Write(Wrap(Text));
                }
                else
                {
                    // The placeholder shows DefaultContentID, not the resolved dynamic ContentID.
                    // Example: DefaultContentID 42 gives "ContentRating[ID=42]".
                    writer.Write(DesignTimeParse("ContentRating[ID=" + DefaultContentID + "]"));
                }
                if (_ClearText)
                {
                    //this way, during a fill, your buildoutput may be called more than once... to simulate a !dirty control.
                    ClearText();
                }
                base.RenderContents(writer);
            }
            catch (Exception ex)
            {
                // Any failure during rendering writes ErrorNotice in place of the widget and keeps
                // the full exception text in _Error.
                writer.Write(ErrorNotice);
                _Error = ex.ToString();
            }
        }

        /// <summary>
        /// Builds the output of the control
        /// </summary>
        protected override void BuildOutput()
        {

            // Builds only when Text is empty. Text that is already present, whether assigned or
            // left by an earlier build, is kept as it is.
            if (Text.Trim() == string.Empty)
            {
                try
                {
                    // Labels are localized before the call below, so BuildContentRatingInput
                    // receives the localized text rather than the raw strings.
                    LocalizeLabels(_Labels);

                    // Passes the resolved ContentID, the ClientID, both graph layouts, Padding and
                    // the three colors, and stores the returned HTML as the control's Text.
                    Text = Connection.BuildContentRatingInput(
                        ContentID,
                        this.ClientID,
                        Page,
                        _Labels,
                        InitialGraphDisplay,
                        CompleteGraphDisplay,
                        Padding,
                        this.BackColor,
                        this.GraphBarColor,
                        this.ForeColor);

                    // An empty or whitespace-only result is replaced with the placeholder, so the
                    // RenderContents check sees non-empty text.
                    if (Text.Trim() == string.Empty)
                    {
                        Text = DesignTimeParse("ContentRating[ID=" + DefaultContentID + "]");
                    }
                }
                catch (WsDneException)
                {
                    //Do not display the ContentRating, since the Content Rating Web Service is not installed.
                    Text = DesignTimeParse("ContentRating[ID=" + DefaultContentID + "]");
                }
                catch (System.NullReferenceException)
                {
                    // A NullReferenceException also produces the plain placeholder, and nothing is
                    // recorded in _Error.
                    Text = DesignTimeParse("ContentRating[ID=" + DefaultContentID + "]");
                }
                catch (Exception ex)
                {
                    // Other failures add " - error occured" to the placeholder and save the
                    // exception text in _Error, so the page still renders.
                    Text = DesignTimeParse("ContentRating[ID=" + DefaultContentID + "] - error occured");
                    _Error = ex.ToString();
                }
            }
        }

        /// <summary>
        /// Wraps the text of the control
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {

            // Wraps the text for toolbar display when WrapMe is set. Because Wrap returns the HTML
            // unchanged outside run time, at design time both branches give the same result.
            if (WrapMe == true)
            {
                return Wrap(Text);
            }
            else
            {
                return Text;
            }
        }
    }

    /// <summary>
    /// Property editor attached to DefaultContentID; it lets the designer pick a content item in a
    /// modal CmsExplorer dialog instead of typing the ID.
    /// </summary>
    public class ContentRatingUITypeEditor : UITypeEditor
    {
        public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
        {
            // A modal style is offered only when there is a context with an instance to edit; in
            // every other case the base editor's style is used.
            if (context != null)
            {
                if (context.Instance != null)
                {
                    return UITypeEditorEditStyle.Modal;
                }
                else
                {
                    return base.GetEditStyle(context);
                }

            }
            else
            {
                return base.GetEditStyle(context);
            }
        }

        /// <summary>
        /// Any missing context, instance or provider returns the incoming value untouched, so the
        /// property keeps its current ID.
        /// </summary>
        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            if (context != null)
            {
                if (context.Instance != null)
                {
                    if (provider != null)
                    {
                        // The instance is cast directly to ContentRating, so this editor expects
                        // to be attached to that control.
                        ContentRating instance = (ContentRating)context.Instance;
                        // 1033 is the language used when the control's LanguageID is 0; a nonzero
                        // LanguageID is passed to the dialog instead.
                        int intDisplayLanguage = 1033;
                        if (instance.LanguageID != 0)
                        {
                            intDisplayLanguage = instance.LanguageID;
                        }
                        CmsExplorer x = new CmsExplorer(DisplayType.ContentRating, value, intDisplayLanguage);

                        if (x.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                        {
                            // Only a nonzero selection replaces the value. Choosing nothing and
                            // pressing OK keeps the previous ID.
                            long iVal = x.GetSelectedID();

                            if (iVal != 0)
                            {
                                value = iVal;
                            }
                            if (x.LanguageID > 0 && instance.LanguageID != 0)
                            {
                                instance.LanguageID = x.LanguageID;
                            }
                            else
                            {
                                instance.Language = 0;
                            }
                        }
                        // The dialog is disposed whether it closed with OK or not, and the value,
                        // changed or not, is then returned to the designer.
                        x.Dispose();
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
            else
            {
                return value;
            }
        }
    }
}
