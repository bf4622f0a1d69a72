/*
 * Counts visits to content items by sending them to a server handler from the browser. A single
 * tracker registers itself in the page's Items. It collects content IDs from the ContentIdsList
 * setter, and the ContentIdsList getter adds the ID read from the query string. At pre-render, if
 * the analytics feature is licensed, it stores the sorted, comma-joined ID list in session under a
 * key built from hash codes. It then registers a script that POSTs a TrackVisit command with the
 * page URL, the referrer and the IDs. A companion type editor lets a designer pick
 * DefaultContentID through a CMS explorer dialog.
 */
namespace Jallavik.Cms.Controls 
{
	using System;
	using System.Drawing;
	using System.Web;
	using System.Web.UI;
	using System.Web.UI.WebControls;
	using System.ComponentModel;
	
    using Jallavik.Cms;
    using Jallavik.Cms.API;
    using Jallavik.Cms.DataIO.LicenseManager;
    using System.Text;

    /// <summary>
    /// Tracks visits to content items for analytics
    /// </summary>
	[DefaultProperty("")]
    [ToolboxData("<{0}:AnalyticsTracker runat=server></{0}:AnalyticsTracker>")]
	public class AnalyticsTracker : EkWebControl
	{
        #region Member
        /// <summary>
        /// Starts as ConfigSpecified; in the code here it is only read and written through
        /// EnableAnalytics.
        /// </summary>
        private ConfigOrBool _EnableAnalytics = ConfigOrBool.ConfigSpecified;
        /// <summary>
        /// Zero means there is no default ID. GetDynamicContentID and GetContentID fall back to
        /// this value.
        /// </summary>
        private long _DefaultContentID = 0;
        /// <summary>
        /// The query-string key that GetDynamicContentID reads the content ID from.
        /// </summary>
        private string _DynamicParameter = "id";
        /// <summary>
        /// Set on each runtime, non-callback pre-render from the license check for the analytics
        /// feature.
        /// </summary>
        private bool _HasAnalyticsFeatures = false;
        /// <summary>
        /// Holds IDs as trimmed strings, in the order they were added. Duplicates are detected by
        /// comparing text, so "7" and "007" are both kept.
        /// </summary>
        private System.Collections.ArrayList _ContentIdsList = new System.Collections.ArrayList();
        /// <summary>
        /// Prefix of the session key. OnPreRender appends the list's hash and a user or client hash
        /// to it.
        /// </summary>
        private string _CmsAnalyticsTrackerSession = "CmsAnalyticsTrackerContentIdList_";
        #endregion

        #region constructors
        /// <summary>
        /// A second tracker on the page only writes a warning to the event log and does not stop.
        /// It then overwrites the Items entry, so GetCurrent returns the tracker initialized last.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            if (null != AnalyticsTracker.GetCurrent(this.Page))
            {
                Jallavik.Cms.EkException.WriteToEventLog("Only one instance of the analytics control may be added to a page at a time.", System.Diagnostics.EventLogEntryType.Warning);
            }
            this.Page.Items[typeof(AnalyticsTracker)] = this;
            base.OnInit(e);
        }
        #endregion

        #region Public

        /// <summary>
        /// Gets or Sets the EnableAnalytics property.
        /// </summary>
        public ConfigOrBool EnableAnalytics
        {
            get
            {
                return _EnableAnalytics;
            }
            set
            {
                _EnableAnalytics = value;
            }
        }

        /// <summary>
        /// Returns the Analytics control that is in effect for the specified page. Null if there is no control.
        /// </summary>
        /// <param name="page"></param>
        /// <returns></returns>
        public static AnalyticsTracker GetCurrent(Page page)
        {
            // A null page throws instead of returning null, so callers must pass a real page.
            if (page == null)
            {
                throw new ArgumentNullException("page");
            }
            // The `as` cast yields null when no tracker has run OnInit on this page yet.
            return page.Items[typeof(AnalyticsTracker)] as AnalyticsTracker;
        }

        /// <summary>
        /// Gets or Sets the DefaultContentID property.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("The Content ID to flag as \"visited\" in the event that no other ID is specified by QueryString (e.g. \"?id=2\"). Set to zero (0) if you do not wish to use a Default Content ID."),
        DefaultValue(0),
        Editor(typeof(AnalyticsTrackerUITypeEditor), typeof(System.Drawing.Design.UITypeEditor))
        ]
        public long DefaultContentID
        {
            get
            {
                return _DefaultContentID;
            }
            set
            {
                // Only a changed value that passes IsValid is stored. Each accepted change marks
                // the control dirty and refreshes the design-time view.
                if ((value != _DefaultContentID) && (IsValid(value)))
                {
                    SetDirty();
                    this._DefaultContentID = value;
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or Sets the QueryString parameter to read a Content ID dynamically - Set to "Use Default" if you wish to always display the default ContentID (static.)
        /// </summary>
        [
            Bindable(true),
            Category("Jallavik"),
            Description("Gets or Sets the QueryString parameter to read a Content ID dynamically - Set to \"Use Default\" if you wish to always display the default ContentID (static.)"),
            DefaultValue("id"),
            TypeConverter(typeof(DynamicContentIDTypeConverter))
        ]
        public string DynamicParameter
        {
            get
            {
                return _DynamicParameter;
            }
            set
            {
                // The name is checked for special characters before it is stored, so a rejected
                // value never reaches _DynamicParameter.
                CheckForSpecialChars("DynamicParameter", value);
                this._DynamicParameter = value;
            }
        }

        /// <summary>
        /// Gets or Sets a list of Content IDs which the associated content visit to be tracked.
        /// </summary>
        [
        Bindable(true),
        Category("Jallavik"),
        Description("Gets or Sets a list of Content IDs which the associated content visit to be tracked."),
        DefaultValue("")
        ]
        public string ContentIdsList
        {
            get
            {
                // Reading this property changes state: the resolved ID is added to the list on
                // every read. Because GetDynamicContentID falls back to DefaultContentID, a
                // positive default is added when the query string has no ID.
                long dynamicContentId = GetDynamicContentID();
                if (0 < dynamicContentId)
                {
                    string strContentId = dynamicContentId.ToString();
                    if (!_ContentIdsList.Contains(strContentId))
                    {
                        _ContentIdsList.Add(strContentId);
                    }
                }
                // The IDs are sorted as text, not as numbers. For example, {"5","12"} plus a query
                // id of 3 gives "12,3,5".
                string[] ids = _ContentIdsList.ToArray(typeof(string)) as string[];
                System.Array.Sort(ids);
                return string.Join(",", ids);
            }
            set
            {
                char[] delimiter = { ',' };
                // The setter appends to the list and never clears it. Entries that are not valid
                // longs are dropped, so " 4, x ,9" adds "4" and "9".
                string[] idsArray = value.Split(delimiter);
                foreach(string idstring in idsArray)
                {
                    string strcontentId = idstring.Trim();
                    long contentId;
                    if (long.TryParse(strcontentId, out contentId))
                    {
                        if (_ContentIdsList != null && !_ContentIdsList.Contains(strcontentId))
                        {
                            _ContentIdsList.Add(strcontentId);
                        }

                    }
                }
            }
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the current ContentID.
        /// </summary>
        protected long ContentID
        {
            get
            {
                // The ID is resolved again on every read through GetContentID, so it follows the
                // current request's query string.
                return GetContentID();
            }
        }

        /// <summary>
        /// Determines whether we're using a static ID or a dynamic one
        /// </summary>
        protected bool Static
        {
            get
            {
                DynamicContentIDTypeConverter converter = new DynamicContentIDTypeConverter();
                TypeConverter.StandardValuesCollection coll = new TypeConverter.StandardValuesCollection(converter.GetStandardValues());
                // The control counts as static when the trimmed DynamicParameter is blank or
                // equals the second standard value of DynamicContentIDTypeConverter.
                if ((coll[1].ToString() == this.DynamicParameter.Trim()) || (this.DynamicParameter.Trim() == string.Empty))
                {
                    return true;
                }
                return false;
            }
        }

        #endregion

        #region Helpers
        /// <summary>
        /// makes a javascript snippet that sends ajax request in the back end to increase visit count.
        /// </summary>
        /// <returns>a string contains a javascript snippet</returns>
        private string MakeClientScript()
        {
            StringBuilder analyticsJavaScript = new StringBuilder();
            analyticsJavaScript.AppendLine("$jallavik.ajax(");
            analyticsJavaScript.AppendLine("{");
            analyticsJavaScript.AppendLine("    type: \"POST\",");
            analyticsJavaScript.AppendLine("    cache: false,");
            analyticsJavaScript.AppendLine("    async: false,");
            // The handler path is built from the application path and made client-usable by
            // ResolveUrl.
            analyticsJavaScript.AppendLine("    url: \"" + this.Page.ResolveUrl(Connection.api.AppPath + "Analytics/tracking/cmsAnalyticsTracker.ashx") + "\",");
            analyticsJavaScript.AppendLine("    data:  ");
            analyticsJavaScript.AppendLine("    {  ");
            analyticsJavaScript.AppendLine("         command: \"TrackVisit\",  ");
            analyticsJavaScript.AppendLine("         url: document.location.href,  ");
            analyticsJavaScript.AppendLine("         referrer: document.referrer,  ");
            // Reads the ContentIdsList getter again, which may add the dynamic ID. The duplicate
            // check keeps it from appearing twice.
            analyticsJavaScript.AppendLine("         contentIds: \"" + this.ContentIdsList + "\"  ");
            analyticsJavaScript.AppendLine("    } ");
            analyticsJavaScript.AppendLine("}); ");

            return analyticsJavaScript.ToString();
        }

        private long GetContentID()
        {
            // Design time always uses the default. Otherwise a static setting skips the query
            // string, and only the dynamic case reads it.
            if (this.DesignTime)
            {
                return this.DefaultContentID;
            }
            if (this.Static)
            {    // no need to check QueryString if the "Use Default" option is selected
                return this.DefaultContentID;
            }
            return this.GetDynamicContentID();
        }

        private long GetDynamicContentID()
        {
            // A missing parameter, non-numeric text or an overflowing value all yield
            // DefaultContentID, so this method never throws to its callers.
            try
            {
                if (this.Page.Request.QueryString[this.DynamicParameter] != null)
                {
                    return Convert.ToInt64(this.Page.Request.QueryString[this.DynamicParameter]);
                }
                return this.DefaultContentID;
            }
            catch
            {
                return this.DefaultContentID;
            }
        }

        #endregion

        #region Render/OnPreRender
        
        /// <summary>
        /// Renders the user control based on runtime or design time. 
        /// </summary>
        /// <param name="writer"></param>
        protected override void Render(HtmlTextWriter writer)
        {
            // At design time, shows a localized "feature locked" notice before the control name
            // when the analytics feature is not enabled.
            if (DesignTime)
            {
                if (!Connection.IsFeatureEnable(Feature.Analytics, false))
                {
                    writer.Write(this.LocalizeString("feature locked error") + " ");
                }
                writer.Write("AnalyticsTracker");
            }
            base.Render(writer);
        }
        
        /// <summary>
        /// This method is called after the event and before rendering the page.
        /// </summary>
        /// <param name="e"></param>
        protected override void OnPreRender(EventArgs e)
        {
            // Tracking runs only at runtime and is skipped for callbacks, so a callback does not
            // register a second visit script.
            if (this.RunTime && !this.Page.IsCallback)
            {
                this._HasAnalyticsFeatures = Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(Connection.api.RequestInformationRef, Feature.Analytics, false);
                if (this._HasAnalyticsFeatures)
                {

                    // contentKeys is the hash code of the ID list with commas turned into
                    // underscores. It makes both the session key and the script key specific to
                    // this set of IDs.
                    string contentKeys = this.ContentIdsList.Replace(",", "_").GetHashCode().ToString();
                    long userId = Connection.api.RequestInformationRef.UserId;
                    string sessionVariableName;                    
                    string clientGuid = Connection.api.RequestInformationRef.ClientTellaraGUID;
                    sessionVariableName = this._CmsAnalyticsTrackerSession;
                    string addHashCode = string.Empty;
                    // Anonymous visitors (UserId 0) are keyed by the hash of their client GUID,
                    // and signed-in users by the hash of their user ID text. For example,
                    // contentKeys "-55" and user 42 give the prefix + "-55" + hash("42").
                    if (userId == 0)
                    {
                        addHashCode = contentKeys + clientGuid.GetHashCode().ToString();
                    }
                    else
                    {
                        addHashCode = contentKeys + userId.ToString().GetHashCode().ToString();
                    }              

                    
                    sessionVariableName += addHashCode;
                    // The session keeps the same ID string that the script sends, under a key tied
                    // to this user and this list.
                    HttpContext.Current.Session[sessionVariableName] = this.ContentIdsList;
                    // The block key includes ClientID and contentKeys, so the same control and ID
                    // list registers the script once per page.
                    Jallavik.Cms.API.JS.RegisterJSBlock(this, this.MakeClientScript(), "ClientScriptTrack_" + ClientID + contentKeys);
                }
            }
            base.OnPreRender(e);
        }

        #endregion
        #region Appearance
        
        /// <summary>
        /// Override overrides the base class ForeColor property
        /// </summary>
        public override Color ForeColor
        {
            get
            {
                return base.ForeColor;
            }
            set
            {
                // Unlike BackColor, this setter marks the control dirty and refreshes on every
                // assignment, even when the color is unchanged.
                SetDirty();
                base.ForeColor = value;
                DesignTimeFill();
            }
        }
        
        /// <summary>
        /// Override overrides the base class BackColor property
        /// </summary>
        public override Color BackColor
        {
            get
            {
                return base.BackColor;
            }
            set
            {
                // Only an actual color change marks the control dirty and refreshes the design
                // view.
                if (value != base.BackColor)
                {
                    SetDirty();
                    base.BackColor = value;
                    DesignTimeFill();
                }
            }
        }
        #endregion

        /// <summary>
        /// Wraps user control with an edit menu
        /// </summary>
        /// <param name="Html"></param>
        /// <returns></returns>
        public override string Wrap(string Html)
        {
            // At runtime, wraps the markup in a toolbar menu. The menu carries the request path as
            // its title, the content language and the resolved ContentID.
            if (this.RunTime)
            {
                try
                {
                    ToolBar.EkWebMenu menu = (ToolBar.EkWebMenu)Connection.api.CreateToolbarObj();
                    menu.MenuContent.Append(Html);
                    menu.ObjectInformation.ObjectTitle = this.Page.Request.Path;
                    menu.ObjectInformation.ObjectLanguage = Connection.api.RequestInformationRef.ContentLanguage;
                    menu.DisplayType.DisplayType = menu.DisplayType.AnalyticsTracker;
                    menu.ObjectInformation.ObjectId = this.ContentID;

                    return menu.Render().ToString();
                }
                catch
                {
                    // Any failure building or rendering the menu falls back to the unwrapped
                    // markup, so the page still renders.
                    return Html;
                }
            }
            else
            {
                return Html;
            }
        }
    }

    /// <summary>
    /// Class used to change the value of the analytics tracker control's properties.
    /// </summary>
    public class AnalyticsTrackerUITypeEditor : System.Drawing.Design.UITypeEditor
    {
        
        public override System.Drawing.Design.UITypeEditorEditStyle GetEditStyle(System.ComponentModel.ITypeDescriptorContext context)
        {
            // A modal dialog is offered only when there is a context with a control instance.
            // Otherwise the base editor style applies.
            if (null != context)
            {
                if (null != context.Instance) 
                {
                    return System.Drawing.Design.UITypeEditorEditStyle.Modal;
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

        public override object EditValue(System.ComponentModel.ITypeDescriptorContext context, System.IServiceProvider provider, object value)
        {
            // Without a context, a provider and an instance, the incoming value is returned
            // unchanged.
            if ((null != context) && (null != provider))
            {
                if (null != context.Instance)
                {
                    AnalyticsTracker ctlBlog = (AnalyticsTracker)context.Instance;
                    // A fixed fallback language ID of 1033 is used when the control's LanguageID
                    // is 0.
                    int languageId = 1033;
                    if (ctlBlog.LanguageID != 0)
                    {
                        languageId = ctlBlog.LanguageID;
                    }
                    CmsExplorer explorer = new CmsExplorer(DisplayType.UseAnalyticsUI, value, languageId);
                    if (explorer.ShowDialog() == System.Windows.Forms.DialogResult.OK)
                    {
                        long selectedId = explorer.GetSelectedID();
                        // Choosing OK with no selection (ID 0) keeps the previous value.
                        if (selectedId != 0)
                        {
                            value = selectedId;
                        }
                        // The explorer's language is copied only when it is positive and the
                        // control already had a nonzero LanguageID. In every other OK case,
                        // Language is set to 0.
                        if ((explorer.LanguageID > 0) && (ctlBlog.LanguageID != 0))
                        {
                            ctlBlog.LanguageID = explorer.LanguageID;
                        }
                        else
                        {
                            ctlBlog.Language = 0;
                        }
                    }
                    // The dialog is disposed whether or not the user chose OK.
                    explorer.Dispose();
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
    }
}
