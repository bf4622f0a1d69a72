/*
 * Shared server-side behaviour of a captcha input whose markup comes from the Captcha.ascx
 * template. During init it adds a custom validation rule that runs on the client. During
 * pre-render it registers style sheets and a startup script that wires the sound, refresh and help
 * buttons. It renders no wrapper tag of its own. Localized texts are read on demand from .resx
 * files under the control-template path, using a culture-specific file when one exists. Most
 * appearance properties inherited from WebControl are hidden and marked obsolete as errors, so
 * code that uses them does not compile.
 */
namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    using System;
    using System.Collections;
    using System.ComponentModel;
    using System.Drawing;
    using System.IO;
    using System.Resources;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.WebControls;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Captcha to help verify human participation.
    /// </summary>
    [ParseChildren(ChildrenAsProperties = true)]
    public abstract class CaptchaBase : InputBase<CaptchaBase, AllValidationRules, String>, INamingContainer
    {
        /// <summary>
        /// Stays null if creating the service throws in the constructor; HandlerPath and
        /// ReadValueFromResourceFile check for null and then return an empty string.
        /// </summary>
        private Jallavik.Cms.Interfaces.Context.ICmsContextService CmsContextService;

        #region Private Members 
        
        /// <summary>
        /// Holds the resource file last probed by GetLocalizedText; it is overwritten on every
        /// localized lookup.
        /// </summary>
        private FileInfo _objFile;
        private String _selector = String.Empty;
        private Boolean _isVisible = true;
        private String _defText = String.Empty;
        private String _helpLink = String.Empty;
        private String _errorMsg = "";

        #endregion Private Members

        #region Constructor

        /// <summary>
        /// Any exception from creating the context service is swallowed, so construction still
        /// succeeds and the service field stays null.
        /// </summary>
        protected CaptchaBase()
        {
            try
            {
                this.CmsContextService = ServiceFactory.CreateCmsContextService();
            }
            catch (Exception)
            {
            }
        }
        
        #endregion Constructor

        #region Public Properties

        public System.Drawing.Color BackgroundColor { get; set; }

        /// <summary>
        /// DefaultValue only informs designers and serialization; the auto-property itself starts
        /// at 0 unless it is assigned.
        /// </summary>
        [DefaultValue(5)]
        public int CodeLength { get; set; }

        public CaptchaType CodeType { get; set; }

        /// <summary>
        /// When this is null or empty, DefaultCaptchaRule uses the localized MismatchErrorMessage
        /// instead.
        /// </summary>
        public String ErrorMessage
        {
            get { return _errorMsg; }
            set { _errorMsg = value; }
        }

        public System.Drawing.Color ForegroundColor { get; set; }

        /// <summary>
        /// Like CodeLength, the attribute does not initialize the property, so it starts as null.
        /// </summary>
        [DefaultValue("GenericSansSerif")]
        public String FontFamily { get; set; }

        /// <summary>
        /// When non-empty, SetInitializationScript wires the help icon to open this URL in a popup
        /// window.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public String HelpUrl
        {
            get { return _helpLink; }
            set { _helpLink = value; }
        }
        
        [DefaultValue("")]
        public String Text
        {
            get { return _defText; }
            set { _defText = value; }
        }

        #endregion Public Properties
         

        #region Overridden Properties

        /// <summary>
        /// This name is also the stem of the resource file names built in GetLocalizedText.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        protected override string DefaultTemplate
        {
            get
            {
                return "Captcha.ascx";
            }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override String Value { get; set; }

        /// <summary>
        /// Obsolete with error set to true: any code that reads or sets this fails to compile,
        /// while the override still forwards to the base.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string AccessKey { get { return base.AccessKey; } set { base.AccessKey = value; } }

        /// <summary>
        /// The getter ignores the stored value and returns Predictable in every case, so an
        /// assignment reaches the base but is never seen through this property.
        /// </summary>
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        [DefaultValue(System.Web.UI.ClientIDMode.Predictable)]
        public override System.Web.UI.ClientIDMode ClientIDMode { get { return System.Web.UI.ClientIDMode.Predictable; } set { base.ClientIDMode = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BackColor { get { return base.BackColor; } set { base.BackColor = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color BorderColor { get { return base.BorderColor; } set { base.BorderColor = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.BorderStyle BorderStyle { get { return base.BorderStyle; } set { base.BorderStyle = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.Unit BorderWidth { get { return base.BorderWidth; } set { base.BorderWidth = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Web.UI.WebControls.FontInfo Font { get { return base.Font; } }
        
        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override System.Drawing.Color ForeColor { get { return base.ForeColor; } set { base.ForeColor = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override Boolean EnableTheming { get { return base.EnableTheming; } set { base.EnableTheming = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string SkinID { get { return base.SkinID; } set { base.SkinID = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string ToolTip { get { return base.ToolTip; } set { base.ToolTip = value; } }

        [Browsable(false)]
        [Bindable(false)]
        [Obsolete("These are not supported in this class.", true)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public override string CssClass { get { return base.CssClass; } set { base.CssClass = value; } }
        
        #endregion Overridden Properties

        #region Localized Properties

        /// <summary>
        /// Each get re-probes and re-reads the .resx file. A key can differ from the property name,
        /// for example HelpToolTip reads HelpImageTitle.
        /// </summary>
        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string AlternateText
        {
            get { return GetLocalizedText("AlternateText"); }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string MismatchErrorMessage
        {
            get { return GetLocalizedText("MismatchErrorMessage"); }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string HelpToolTip
        {
            get { return GetLocalizedText("HelpImageTitle"); }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string RefreshToolTip
        {
            get { return GetLocalizedText("RefreshImageTitle"); }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string Title
        {
            get { return GetLocalizedText("CaptchaImageToolTip"); }
        }

        [Browsable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public string SpeakerToolTip
        {
            get { return GetLocalizedText("SpeakerImageTitle"); }
        }

        #endregion

        #region Public Properties

        /// <summary>
        /// With UIPath "/ui" this gives "/ui/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx";
        /// it is empty when the context service could not be created.
        /// </summary>
        public String HandlerPath
        {
            get { return ( null != this.CmsContextService ? String.Format("{0}/handlers/Jallavik/Controls/ZenteTo/CaptchaImage.ashx", this.CmsContextService.UIPath) : String.Empty); }
        }

        /// <summary>
        /// The setter prepends '#', so assigning "cap1" stores "#cap1". Before any assignment the
        /// getter returns an empty string. SetInitializationScript appends "_Captcha_buttonSet",
        /// giving "#cap1_Captcha_buttonSet".
        /// </summary>
        public string Selector
        {
            get { return _selector; }
            set { _selector = "#" + value; }
        }

        /// <summary>
        /// Kept in a private field rather than in the base property; OnInit and OnPreRender skip
        /// their work when it is false.
        /// </summary>
        [DefaultValue(true)]
        public override Boolean Visible 
        {
            get { return _isVisible; }
            set { _isVisible = value; }
        }

        #endregion Public Properties

        #region Protected Event Handlers

        /// <summary>
        /// The rule is added before base.OnInit runs, so it is already in ValidationRules when the
        /// base initializes; nothing is added in design mode or when the captcha is hidden.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            if(!DesignMode && Visible)
            { 
               DefaultCaptchaRule();
            }

            base.OnInit(e);
        }

        protected override void Render(HtmlTextWriter writer)
        {
            // Throws if the control is not placed inside a server-side form.
            this.Page.VerifyRenderingInServerForm(this);
            base.Render(writer);
        }

        protected override void OnPreRender(EventArgs e)
        {
            if (Visible)
            {
                // Registration happens only for a visible captcha; the stylesheet path is built
                // from the context service's UIPath.
                Packages.Jallavik.CssFrameworkBase.Register(this, true);
                Packages.jQuery.jQueryUI.ThemeRoller.Register(this, true);
                UI.Css.Register(this, CmsContextService.UIPath + "/css/Jallavik/Controls/zenteto-captcha.css", BrowserTarget.Current, true);

                SetInitializationScript();
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// These empty overrides replace the element WebControl would wrap around its content, so
        /// only the template's markup is written.
        /// </summary>
        public override void RenderBeginTag(HtmlTextWriter writer)
        {
            /* No render method in the control */
        }

        public override void RenderEndTag(HtmlTextWriter writer)
        {
            /* No render method in the control */
        }

        #endregion Protected Event Handlers

        #region Private Methods

        private void DefaultCaptchaRule()
        {
            // Client-side validation calls the named JavaScript function. The message is the
            // configured ErrorMessage, or the localized mismatch text when ErrorMessage is null or
            // empty.
            var rule = new CustomRule
            {
                ErrorMessage = ((null != this.ErrorMessage && this.ErrorMessage.Length > 0)
                                        ? this.ErrorMessage 
                                        : this.MismatchErrorMessage),
                JavascriptFunctionName = "Jallavik.Controls.ZenteTo.Captcha.CaptchaSubmit",
                ClientValidationEnabled = true
            };

            this.ValidationRules.Add(rule);
        }

        /// <summary>
        /// The file is chosen by the client culture. For en-US it is Captcha.ascx.resx. For any
        /// other culture, such as de-DE, it first tries Captcha.ascx.de-DE.resx and falls back to
        /// Captcha.ascx.resx when that file is missing. No language-only file such as
        /// Captcha.ascx.de.resx is tried.
        /// </summary>
        string GetLocalizedText(string key)
        {
            var resourceFile = "Captcha.ascx";
            var culture = new CurrentClientCulture();
            var cultureName = culture.Name;

            if (cultureName != "en-US")
            { resourceFile = resourceFile + "." + cultureName; }

            resourceFile += ".resx";
            
            // The path is mapped through Page.Server, so this needs the control to be on a page.
            this._objFile = new FileInfo(this.Page.Server.MapPath(CmsContextService.ServerControlTemplatePath + "/ZenteTo/App_LocalResources/" + resourceFile));

            if (false == _objFile.Exists)
            { resourceFile = "Captcha.ascx.resx"; }

            return ReadValueFromResourceFile(resourceFile, key);
        }

        /// <summary>
        /// Scans the entries in order and returns the first one whose key equals the requested key.
        /// A missing or unreadable file, an absent key, or a null context service all give an empty
        /// string, because exceptions are swallowed.
        /// </summary>
        private String ReadValueFromResourceFile(String resourceFileName, String key)
        {
            var result = String.Empty;

            if (null == this.CmsContextService) { return result; }

            try
            {
                var reader = new ResXResourceReader(this.Page.Server.MapPath(CmsContextService.ServerControlTemplatePath + "/ZenteTo/App_LocalResources/" + resourceFileName));

                foreach (DictionaryEntry d in reader)
                {
                    if (d.Key.Equals(key))
                    {
                        result = d.Value.ToString();
                        break;
                    }
                }
            }
            catch (Exception)
            {
            }

            return result;
        }

        /// <summary>
        /// Builds one startup script. It resets the pressed state of this captcha's button-set
        /// labels, starts the sound manager, binds the volume and refresh icons to their client
        /// functions, and adds help-link wiring only when HelpUrl is set.
        /// </summary>
        private void SetInitializationScript()
        {
            StringBuilder sbScript = new StringBuilder();

            // The click handler is bound to every label on the page; the parent test against
            // Selector limits the reset to labels in this captcha's button set.
            sbScript.Append("$('label').click(function () {" + Environment.NewLine);
            sbScript.Append("      if ($(this).parent().is('" + Selector + "_Captcha_buttonSet')) { " + Environment.NewLine);
            sbScript.Append("            var button = $(this);" + Environment.NewLine);
            // After 1000 ms the label's aria-pressed is set back to false and ui-state-active is
            // removed, so the button reads as released again.
            sbScript.Append("            setTimeout(function () { button.attr('aria-pressed', 'false').removeClass('ui-state-active'); }, 1000);" + Environment.NewLine);
            sbScript.Append("       }" + Environment.NewLine);
            sbScript.Append("  });" + Environment.NewLine);

            sbScript.Append(Environment.NewLine + "Jallavik.Controls.ZenteTo.Captcha.SoundManager();" + Environment.NewLine);

            // These bindings use class selectors rather than Selector, so they attach to every
            // matching icon on the page.
            sbScript.Append(Environment.NewLine + "$jallavik('.ui-icon-volume-on').parent().click(function(){ " + Environment.NewLine);
            sbScript.Append("     Jallavik.Controls.ZenteTo.Captcha.PlaySound();" + Environment.NewLine);
            sbScript.Append(" });" + Environment.NewLine);

            sbScript.Append(Environment.NewLine + "$jallavik('.ui-icon-refresh').parent().click(function(){ " + Environment.NewLine);
            sbScript.Append("     Jallavik.Controls.ZenteTo.Captcha.Refresh();" + Environment.NewLine);
            sbScript.Append(" });" + Environment.NewLine);

            // The generated onclick opens a resizable 500 by 500 window named Help and returns
            // false, which cancels the element's own navigation.
            if(!string.IsNullOrEmpty(HelpUrl))
            {
                sbScript.Append(Environment.NewLine + "$jallavik('.zenteto-captcha').find('.ui-icon-help').parent()\r\n"
                        + "                        .attr('onclick',\"window.open('" + HelpUrl +"','Help','width=500,height=500,resizable=1,scrollbars=yes');return false;\");" + Environment.NewLine);
            }

            // The whole script is registered as a single block for this control.
            JavaScriptResolver.RegisterJavaScriptBlock(this, sbScript.ToString(), true);
        }     
        
        #endregion Private Methods
    }
}
