namespace Jallavik.Cms.Controls
{
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Common;
    using System;
    using System.Collections.Generic;
    using System.Collections.Specialized;
    using System.ComponentModel;
    using System.Diagnostics;
    using System.IO;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using System.Web.UI.WebControls.WebParts;
    using System.Xml;

    /// <summary>
    /// Server control for selecting a currency.
    /// </summary>
    [ToolboxData("<{0}:CurrencySelect runat=server></{0}:CurrencySelect>")]
    public class CurrencySelect : ECommerceControl
    {
        #region Member Variables
        protected XsltOverride _OverrideXslt;
        private int _langIDBak;
        private MarkupData _markupdata;
        private List<CurrencyData> _currencyList;
        private NameValueCollection PostBackData;
        private string _displayXslt;
        bool _wrapMe = true;
        /// <summary>
        /// Fallback currency used only in design time, because OnInit replaces it with the shop's
        /// current currency at run time.
        /// </summary>
        private long _currencyId = 300;
        private string _stylesheet = string.Empty;

        private string _urlpath = string.Empty;
        private NameValueCollection _urlparams = new NameValueCollection();
        #endregion

        #region Constructor

        /// <summary>
        /// Initializes a new instance of the CurrencySelect class.
        /// </summary>
        public CurrencySelect()
        {
            ControlName = "CurrencySelect";
            DisplayXslt = "CurrencySelect.xsl";
            _stylesheet = EkWebControl.GetFilenameFromPath(EkWebControl.GetEnumDescription(API.Css.ManagedStyleSheet.CommerceCurrencySelect));
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets amount of time the server control’s data is cached.
        /// The default is 0 (zero). This is the amount of time, in seconds,
        /// a control’s data is cached.
        /// For example, if you want to cache the data for five minutes,
        /// you set the CacheInterval property to 300 (three hundred).
        /// </summary>
        [Browsable(false)]
        [Description("Sets the amount of time the server control’s data is cached. The default is 0 (zero). This is the amount of time, in seconds, a control’s data is cached. For example, if you want to cache the data for five minutes, you set the CacheInterval property to 300 (three hundred).")]
        [DefaultValue(0)]
        [Personalizable]
        [Obsolete("CacheInterval is not supported by this control.")]
        public virtual double CacheInterval
        {
            get
            {
                return _cacheInterval;
            }
            set
            {
                if (_cacheInterval != value)
                {
                    _cacheInterval = value;
                    SetDirty();
                    DesignTimeFill();
                }
            }
        }

        /// <summary>
        /// Gets or sets display XSLT.
        /// </summary>
        [Bindable(true)]
        [Category("Jallavik")]
        [Description("Specify an external XSLT file to render the control. By default, the control uses CurrencySelect.xsl. This file is located in \"<Site Root>\\Workarea\\Xslt\\Commerce.\" Important: If you want to edit this file, it is strongly recommended that you make a copy, change its name and move it outside of the Workarea folder. If you make changes to this file and do not move it out of the Workarea, this file and the changes will be lost when you upgrade.")]
        [TypeConverter(typeof(XsltOrderTypeConverter))]
        [DefaultValue("Commerce/CurrencySelect.xsl")]
        [Personalizable]
        public override string DisplayXslt
        {
            get
            {
                return _displayXslt;
            }
            set
            {
                if (_displayXslt != value)
                {
                    _displayXslt = value;
                    // Only the bare default name, compared without case and surrounding spaces,
                    // gets the commerce XSLT folder added in front; custom paths are kept
                    // unchanged.
                    if ("currencyselect.xsl" == _displayXslt.ToLower().Trim())
                    {
                        _displayXslt = CommerceXslPath() + _displayXslt;
                    }
                    SetDirty();
                }
            }
        }

        /// <summary>
        /// Specify the path to a style sheet for use with this server control.
        /// The location can be relative or absolute. Leave blank to use the default style sheet.
        /// </summary>
        [Category("Jallavik")]
        [Description("Specify the path to a style sheet for use with this server control. The location can be relative or absolute. Leave blank to use the default style sheet.")]
        [TypeConverter(typeof(CurrencySelectCssTypeConverter))]
        [DefaultValue("Workarea/csslib/Commerce/CurrencySelect.css")]
        public string Stylesheet
        {
            get
            {
                return _stylesheet;
            }
            set
            {
                _stylesheet = value;
            }
        }

        /// <summary>
        /// Gets currency data.
        /// </summary>
        [Bindable(true)]
        [Browsable(false)]
        [Category("Jallavik")]
        [Description("Returns Currency Data.")]
        [Personalizable]
        public List<CurrencyData> EkItem
        {
            get
            {
                return _currencyList;
            }
            set
            {
                _currencyList = value;
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// Sets the content language.
        /// </summary>
        protected void SetContentLanguage()
        {
            if (LanguageID != 0)
            {
                // Saves the caller's language so that ResetContentLanguage can restore it after
                // the read.
                this._langIDBak = Connection.api.ContentLanguage;
                Connection.api.ContentLanguage = LanguageID;
            }
            else
            {
                Connection.api.ContentLanguage = Connection.api.ContentLanguage;
                Connection.apiSupport.ContentLanguage = Connection.api.ContentLanguage;
            }
        }

        /// <summary>
        /// Resets the content language.
        /// </summary>
        protected void ResetContentLanguage()
        {
            // A backup of zero means SetContentLanguage never switched the language, so nothing is
            // restored.
            if (this._langIDBak != 0)
            {
                Connection.api.ContentLanguage = _langIDBak;
            }
        }

        /// <summary>
        /// Reads the markup.
        /// </summary>
        protected void ReadAll()
        {
            if (!DesignTime)
            {
                try
                {
                    this.SetContentLanguage();
                    // Fetched on every fill and used by CreateCurrencyListXml; when the read
                    // fails, the previous list or null stays in place.
                    _currencyList = Connection.GetActiveCurrencyList();

                    if (this.MarkupLanguage.Length > 0)
                    {
                        // Request parameters are read only once, and only at run time, because
                        // there is no request during design.
                        if (PostBackData == null && RunTime)
                        {
                            PostBackData = HttpContext.Current.Request.Params;
                        }
                        _markupdata = Markup.ReadMarkup(MarkupLanguage, "CurrencySelect", Page, PostBackData);
                    }
                    // This line is inside the try, so an exception thrown before it leaves the
                    // overridden content language in place.
                    ResetContentLanguage();
                }
                catch (Exception ex)
                {
                    _Error = ex.Message;
                    PublishEvent("", false, ex, EventLogEntryType.Error);
                }
            }
        }
        #endregion

        #region Protected Methods

        /// <summary>
        /// Raises the init event.
        /// </summary>
        /// <param name="e">The System.EventArgs object that contains the event data.</param>
        protected override void OnInit(EventArgs e)
        {
            if (!DesignTime)
            {
                // The shopper's current currency; it sets which list entry is marked selected and
                // which choice the script ignores.
                _currencyId = Connection.api.RequestInformationRef.CommerceSettings.CurrencyId;
                _urlpath = HttpContext.Current.Request.ServerVariables["URL"];
                // Captured here because GetCurrencySelectJS, called a few lines later, builds the
                // reload URL from these values.
                _urlparams = HttpContext.Current.Request.QueryString;
            }
            // Turns off the automatic fill at init; Fill then runs only while the control is
            // dirty.
            DoInitFill = false;
            
            if (!Locked)
            {
                // The script is registered under a key per control instance, so each selector on
                // a page emits its own function.
                this.Page.ClientScript.RegisterClientScriptBlock(this.GetType(), "__EkCurrencySelectJS_" + ClientID, this.GetCurrencySelectJS(), true);
                if (RunTime && !this.Page.IsCallback)
                {
                    base.AddCssLink(Stylesheet, API.Css.ManagedStyleSheet.CommerceCurrencySelect);
                }
            }
            base.OnInit(e);
        }

        /// <summary>
        /// Fills the control.
        /// </summary>
        public override void Fill()
        {
            if (Dirty)
            {
                // Counts the number of real rebuilds; calls made while the control is clean do not
                // count.
                _FillCount++;
                ReadAll();
                BuildOutput();
                SetClean();
            }
        }

        /// <summary>
        /// Attaches the wrapper to the control.
        /// </summary>
        /// <param name="Html">The HTML markup.</param>
        /// <returns>The wrapper.</returns>
        public override string Wrap(string Html)
        {
            // Returns the HTML unchanged, so this control never adds the base wrapper markup.
            return Html;
        }

        /// <summary>
        /// Renders the control to the specified HTML writer.
        /// </summary>
        /// <param name="writer">System.Web.UI.HtmlTextWriter that represent the output stream to render HTML content
        /// on the client.</param>
        protected override void Render(HtmlTextWriter writer)
        {

            if (!Locked && RunTime && !this.Page.IsCallback && this.MarkupLanguage != "")
            {
                this.Page.ClientScript.GetCallbackEventReference(this, "args", "IAjax.DisplayResult", "context", "IAjax.DisplayError", false);
            }
            base.Render(writer);
        }

        /// <summary>
        /// Assembles the content from the properties and libraries to HTML.
        /// </summary>
        protected override void BuildOutput()
        {
            if (RunTime)
            {
                // Transforms only when Text is empty, so content placed in Text earlier is never
                // overwritten.
                if (Text.Trim() == string.Empty)
                {
                    try
                    {
                        CreateXml();
                        ProcessXml();
                    }
                    catch (WsDneException)
                    {
                        // A missing service or missing data falls back to the design-time
                        // placeholder and records no error.
                        Text = DesignTimeParse(ControlName ?? "");
                    }
                    catch (NullReferenceException)
                    {
                        Text = DesignTimeParse(ControlName ?? "");
                    }
                    catch (Exception ex)
                    {
                        Text = DesignTimeParse(this.ControlName + " - error occured");
                        _Error = ex.ToString();
                    }
                }
            }
            else
            {
                base.BuildOutput();
            }
        }

        /// <summary>
        /// Causes a control to return its value in the form of a string.
        /// </summary>
        /// <returns>An empty string if there are no contents in the control, 
        /// otherwise the generated content of the control.</returns>
        public override string ToString()
        {
            return Text;
        }

        /// <summary>
        /// Creates the XML string which is transformed to produce the HTML output for this control.
        /// </summary>
        protected override void CreateXml()
        {
            StringWriter stringWriter = new StringWriter();
            XmlTextWriter xtw = new XmlTextWriter(stringWriter);
            try
            {
                // If the XML is not dirty, nothing is written and the XML document loaded earlier
                // is kept.
                if (this.XmlIsDirty)
                {
                    xtw.WriteStartElement("root");
                    xtw.WriteElementString("controlId", ClientID);
                    xtw.WriteElementString("appPath", _appPath);
                    xtw.WriteElementString("sitePath", _sitePath);
                    xtw.WriteElementString("appImagePath", AppImgPath());
                    xtw.WriteElementString("currencyId", _currencyId.ToString());
                    xtw.WriteElementString("currencyCharacter", CurrencyCulture);
                    this.CreateXmlForResourceStrings(xtw);
                    this.CreateCurrencyListXml(xtw);

                    // append optional xml from child controls
                    stringWriter.GetStringBuilder().Append(this.LoadCustomXml());
                    xtw.WriteEndElement();

                    this.LoadXmlDoc(stringWriter.ToString());
                }
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, EventLogEntryType.Error);
                _Error = ex.Message;
            }
            finally
            {
                xtw.Close();
                stringWriter.Close();
                xtw = null;
                stringWriter = null;
            }
        }

        /// <summary>
        /// Creates XML string for currency list.
        /// </summary>
        /// <param name="xtw">XmlTextWriter to build the new XML string</param>
        protected void CreateCurrencyListXml(XmlTextWriter xtw)
        {
            try
            {
                xtw.WriteStartElement("currencyList");
                // If the currency list is not null...
                if (_currencyList != null)
                {
                    // ...then for each item in the current currency list
                    for (int i = 0; i < _currencyList.Count; i++)
                    {
                        // create a new xml element named currency...
                        xtw.WriteStartElement("currency");

                        // ...and create a sub-element for each variable
                        xtw.WriteElementString("AlphaIsoCode", _currencyList[i].AlphaIsoCode);
                        xtw.WriteElementString("Enabled", _currencyList[i].Enabled.ToString().ToLower());
                        xtw.WriteElementString("Id", _currencyList[i].Id.ToString());
                        xtw.WriteElementString("Name", _currencyList[i].Name);
                        // Alternates for the transform's row styling: index 0 gives false, index 1
                        // gives true, index 2 gives false.
                        xtw.WriteElementString("oddRow", (((i & 1) == 1)).ToString().ToLower());
                        // With no match, for example a current currency that is no longer active,
                        // no entry is marked selected.
                        xtw.WriteElementString("selected", (_currencyList[i].Id == _currencyId).ToString().ToLower());
                        xtw.WriteEndElement();
                    }
                }

                // close currency list element
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, EventLogEntryType.Error);
                _Error = ex.Message;
            }
        }

        /// <summary>
        /// Creates XML string for resource strings.
        /// </summary>
        /// <param name="xtw">XmlTextWriter to build the new XML string</param>
        protected void CreateXmlForResourceStrings(XmlTextWriter xtw)
        {
            try
            {
                xtw.WriteStartElement("resourceStrings");
                xtw.WriteElementString("selectHyphen", this.GetMessage("lbl select hyphen"));
                xtw.WriteElementString("selectYourCurrency", this.GetMessage("select your currency label"));
                xtw.WriteEndElement();
            }
            catch (Exception ex)
            {
                PublishEvent("", false, ex, EventLogEntryType.Error);
            }
        }

        /// <summary>
        /// Gets the currency select JavaScript.
        /// </summary>
        /// <returns>The JavaScript.</returns>
        private string GetCurrencySelectJS()
        {
            StringBuilder currencyChangeJs = new StringBuilder();
            NameValueCollection tempParams = new NameValueCollection();
            foreach (string tempKey in this._urlparams.AllKeys)
            {
                // The URL of the page is placed inside a JavaScript string literal, so its parts are encoded for JavaScript
                string jsKey = tempKey == null ? null : HttpUtility.JavaScriptStringEncode(tempKey);
                // Keys and values are encoded here because the URL is placed inside a
                // single-quoted JavaScript string. A repeated query key turns into a single
                // comma-joined value.
                tempParams.Add(jsKey, HttpUtility.JavaScriptStringEncode(this._urlparams[tempKey]));
            }

            // The replacement for CurrencyType ends the JS string and joins in the chosen value at
            // run time, giving, for example, '/shop.aspx?CurrencyType=' + switchtoCurrency + ''.
            string redirecturl = HttpUtility.JavaScriptStringEncode(this._urlpath) + geturlstring(new string[] { "CurrencyType" }, new string[] { "' + switchtoCurrency + '" }, tempParams);
            currencyChangeJs.Append("function ekCurrencyChange_" + ClientID + "(curSelObj)").Append(Environment.NewLine);
            currencyChangeJs.Append("{").Append(Environment.NewLine);
            currencyChangeJs.Append("     var switchtoCurrency = curSelObj.options[curSelObj.selectedIndex].value;").Append(Environment.NewLine);
            // The select value is a string and the current id is a number, so != compares them
            // loosely. Choosing the currency already in use causes no reload.
            currencyChangeJs.Append("     var currentCurrency = " + this._currencyId.ToString() + ";").Append(Environment.NewLine);
            currencyChangeJs.Append("     if ( switchtoCurrency != currentCurrency ) {").Append(Environment.NewLine);
            currencyChangeJs.Append("         window.location = '" + redirecturl + "';").Append(Environment.NewLine);
            currencyChangeJs.Append("     }").Append(Environment.NewLine);
            currencyChangeJs.Append("}").Append(Environment.NewLine);

            return currencyChangeJs.ToString();
        }
        #endregion
    }
}
