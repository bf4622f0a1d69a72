/*
 * Provides an ASP.NET Web Forms control that turns a div into an in-place Aloha rich-text editor
 * and hands edits back through postbacks. OnInit adds the content div, and OnPreRender, or
 * RenderContent when hosted inside another control, runs RegisterResources and then InitAloha.
 * RegisterResources resolves the toolbar template into a plugin list held in _toolbarConfigValue,
 * registers the editor CSS and scripts, and adds one package per listed plugin. Each package
 * builder appends localized resource-text JavaScript to _javaScriptBlockOnParse, which InitAloha
 * later emits along with the script that binds the editor to the div. Static helpers swap script
 * tags for marked textareas before editing, restore them for publishing, and produce XHTML.
 */
#region Using Directives
using System;
using System.ComponentModel;
using System.Text;
using System.Web;
using System.Web.Script.Serialization;
using System.Web.UI;
using System.Web.UI.HtmlControls;
using System.Xml;
using Newtonsoft.Json;
using System.Collections.Generic;
using HtmlAgilityPack;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Localization;
using Jallavik.Cms.Framework.UI.Configuration;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Interfaces.Context;
using System.Text.RegularExpressions;
#endregion

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Widgets
{
    /// <summary>
    /// Base class for Jallavik Editor Control.
    /// </summary>
    [System.Web.UI.ParseChildren(false)]
    [System.Web.UI.PersistChildren(true)]
    public abstract class EditorBase : System.Web.UI.Control, System.Web.UI.INamingContainer, System.Web.UI.IPostBackEventHandler
    {
        #region Member Variables
        /// <summary>
        /// Created anew by each RegisterResources or GetPluginResources call; its UIPath prefixes
        /// every editor script and CSS URL, including the plugin CSS built in the get*JS methods.
        /// </summary>
        private ICmsContextService _cmsContextService;
        /// <summary>
        /// Comma-separated plugin paths for the current toolbar, filled by RegisterResources or
        /// GetPluginResources; isPluginNeeded searches this string, so it must be set before any
        /// plugin check runs.
        /// </summary>
        private string _toolbarConfigValue = string.Empty;
        /// <summary>
        /// Accumulates the resource-text scripts appended by the get*JS builders; InitAloha
        /// registers it, so it only holds content if RegisterResources ran first. It is only ever
        /// appended to, so a second RegisterResources call on the same instance adds the blocks
        /// again.
        /// </summary>
        private string _javaScriptBlockOnParse = string.Empty;
        /// <summary>
        /// Holds the Aloha.ready binding script for the non-callback path; InitAloha appends to it
        /// with +=, so repeated calls on one instance register the earlier bindings again.
        /// </summary>
        private string _javaScriptBlockOnReady = string.Empty;
        /// <summary>
        /// Key into the "EditInContext" template table of the UI configuration; RegisterResources
        /// reads the template's Path as the plugin list.
        /// </summary>
        private string _toolbarConfig = "Minimal";
        /// <summary>
        /// When not empty, its value is registered as the configuration script in place of the
        /// generated AlohaJallavik.aspx URL.
        /// </summary>
        private string _configScript = "";
        private JavaScriptSerializer _jsonSerializer = new JavaScriptSerializer();
        private bool _loadAlohaJS = true;
        /// <summary>
        /// Read only in OnPreRender: when false, the editor is set up even while Visible is false.
        /// </summary>
        private bool _checkVisibility = true;
        #endregion

        #region Constructor
        /// <summary>
        /// Wraps the editable content in a div with the fixed ID "Content"; Selector returns this
        /// child's ClientID, so the client scripts locate the editor through that ID.
        /// </summary>
        public EditorBase()
        {
            ContentControl = new HtmlGenericControl("div");
            ContentControl.ID = "Content";
        }
        /// <summary>
        /// Accepts only the tag name "div", compared case-sensitively, so "DIV" or "span" throws;
        /// any accepted call builds the same child as the parameterless constructor.
        /// </summary>
        public EditorBase(string txt)
        {
            if (txt != "div")
            {
                throw (new ArgumentException("Editor: TagName must be \"div\""));
            }
            else
            {
                ContentControl = new HtmlGenericControl("div");
                ContentControl.ID = "Content";
            }
        }
        #endregion
        #region properties

        /// <summary>
        /// The HTML content wrapped in a control. Exposing a subclass is necessary to be able to treat this as read-only. 
        /// </summary>
        public System.Web.UI.HtmlControls.HtmlGenericControl ContentControl { get; set; }

        /// <summary>
        /// The HTML content defining the widget. Set by the page designer.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public string InnerHtml
        {
            // Reads and writes go straight to the child div, so content set before OnPreRender may
            // be replaced by the placeholder text when the editor is not set up.
            get { return this.ContentControl.InnerHtml; }
            set { this.ContentControl.InnerHtml = value; }
        }

        /// <summary>
        /// A convenenience property for inserting and retrieving inner text.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public string InnerText
        {
            get { return this.ContentControl.InnerText; }
            set { this.ContentControl.InnerText = value; }
        }

        /// <summary>
        /// Changes the tag of the child element after construction, which the string constructor
        /// does not check.
        /// </summary>
        public string TagName
        {
            get
            {
                return this.ContentControl.TagName;
            }
            set
            {
                this.ContentControl.TagName = value;
            }
        }

        /// <summary>
        /// The name set here must match a template key in configuration; an unknown key drops
        /// RegisterResources into its built-in plugin list.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        [System.ComponentModel.Description("The design to use with this control.")]
        [System.ComponentModel.TypeConverter(typeof(EIC_TypeConverter))]
        [System.ComponentModel.DefaultValue("Minimal")]
        public string ToolbarConfig
        {
            get
            {
                return this._toolbarConfig;
            }
            set
            {
                this._toolbarConfig = value;
            }
        }


        /// <summary>
        /// Setting a value skips the generated configuration URL, so the plugin list is no longer
        /// passed to the client through its query string.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        [System.ComponentModel.Description("The config to use with this control.")]
        [System.ComponentModel.DefaultValue("")]
        public string ConfigScript
        {
            get
            {
                return this._configScript;
            }
            set
            {
                this._configScript = value;
            }
        }

        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        [System.ComponentModel.Description("This property is used to force loading aloha even its base control is invisible.")]
        [System.ComponentModel.TypeConverter(typeof(EIC_TypeConverter))]
        [System.ComponentModel.DefaultValue(true)]
        public bool CheckVisibility
        {
            get
            {
                return this._checkVisibility;
            }
            set
            {
                this._checkVisibility = value;
            }
        }

        /// <summary>
        /// ContentID, FolderID and the two language values are written as numbers into the client
        /// data object built by InitAloha; UserLanguage is not read in the code shown.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public long ContentID { get; set; }

        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public long FolderID { get; set; }

        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public int UserLanguage { get; set; }

        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public int ContentLanguage { get; set; }

        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public int DefaultContentLanguage { get; set; }

        /// <summary>
        /// Optional extra stylesheet; RegisterResources registers it only when the value is not
        /// null or empty.
        /// </summary>
        [System.ComponentModel.Bindable(false)]
        [System.ComponentModel.Category("ZenteTo")]
        public string Stylesheet { get; set; }

        /// <summary>Whether the editor leaves images at their size (the site's setting); handed to the editor with its data.</summary>
        public bool DisableImageResize { get; set; }

        [Browsable(false)]
        [Bindable(false)]
        [EditorBrowsable(EditorBrowsableState.Never)]
        public bool LoadAlohaJS
        {
            get
            {
                return this._loadAlohaJS;
            }
            set
            {
                this._loadAlohaJS = value;
            }
        }

        /// <summary>
        /// Client-side element id of the content div; InitAloha builds its jQuery selectors from
        /// it.
        /// </summary>
        public string Selector
        {
            get
            {
                return this.ContentControl.ClientID;
            }
        }
        #endregion
        /// <summary>
        /// The content div joins the control tree here, before base initialization, so it exists
        /// for the rest of the page lifecycle and gets its ClientID.
        /// </summary>
        protected override void OnInit(EventArgs e)
        {
            this.Controls.Add(this.ContentControl);
            base.OnInit(e);
        }
        /// <summary>
        /// Decides per request whether the live editor or a plain placeholder is rendered.
        /// </summary>
        protected override void OnPreRender(EventArgs e)
        {
            // For example, Visible=false with CheckVisibility=true gives the placeholder, while
            // Visible=false with CheckVisibility=false still sets up the editor; in design mode
            // the placeholder is always used. Callback mode follows Page.IsCallback.
            if ((this.Visible || (!this.CheckVisibility)) && !DesignMode)
            {
                // RegisterResources must come before InitAloha because it fills
                // _toolbarConfigValue and _javaScriptBlockOnParse, which InitAloha emits.
                this.RegisterResources(this);
                this.InitAloha(this, this.Page.IsCallback);
            }
            else
            {
                // Replaces whatever content the control held for this render with fixed text.
                this.ContentControl.InnerHtml = "Editor Control";
            }

            base.OnPreRender(e);
        }

        /// <summary>
        /// Registers CSS, configuration script, core script, optional stylesheet and plugin
        /// packages against the given control; RenderContent passes a host control here instead of
        /// this editor.
        /// </summary>
        public void RegisterResources(Control control)
        {
            this._cmsContextService = ServiceFactory.CreateCmsContextService();
            try
            {
                // Any failure in this lookup, such as a missing control entry or an unknown
                // template key, is caught by the bare catch below and replaced by the built-in
                // plugin list.
                this._toolbarConfigValue = UiConfiguration.Configuration.Controls["EditInContext"].Templates[this.ToolbarConfig].Path;
            }
            catch
            {
                // The fallback list includes jallavik/general and jallavik/hyperlink, so with it
                // the package gets only the general and link plugins, plus their resource text.
                this._toolbarConfigValue = "dom-to-xhtml/dom-to-xhtml,jallavik/general,common/ui,jallavik/format,common/contenthandler,common/table,common/block,common/list,jallavik/hyperlink,common/highlighteditables,common/undo,common/paste,common/horizontalruler,common/abbr";
            }
            string toolbarConfigScript = string.Empty;
            if (this._configScript != "")
            {
                toolbarConfigScript = this._configScript;
            }
            else
            {
                // The plugin list is URI-escaped into the plugins query parameter; for example
                // "a/b,c/d" is sent as "a%2Fb%2Cc%2Fd".
                toolbarConfigScript = this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/AlohaJallavik.aspx?plugins=" + Uri.EscapeDataString(this._toolbarConfigValue);
            }
            string alohaCoreUrl = this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/lib/aloha-full.min.js";
            string alohaCssUrl = this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/css/aloha.css";

            // Registration order is stylesheet, configuration script, core library, optional page
            // stylesheet, then plugin packages; the configuration script is registered before the
            // core library.
            try
            {
                Framework.UI.Css.Register(control, alohaCssUrl);
                Framework.UI.JavaScript.Register(control, toolbarConfigScript, true);
                Framework.UI.JavaScript.Register(control, alohaCoreUrl, true);
                if (!string.IsNullOrEmpty(this.Stylesheet))
                {
                    Framework.UI.Css.Register(control, this.Stylesheet, BrowserTarget.Generic, true);
                }
                // Gathers one child package per listed plugin and registers them together;
                // building them also appends their resource scripts to _javaScriptBlockOnParse as
                // a side effect.
                Package dynamicEditorRegistrationPackage = new Package();
                this.addPluginPakagesToPackage(dynamicEditorRegistrationPackage);

                dynamicEditorRegistrationPackage.Register(control, true);
            }
            catch (Exception ex)
            {
                // Any exception from the registrations is rethrown as KeyNotFoundException,
                // keeping only the inner message text, not the original exception object.
                throw new KeyNotFoundException("Provider Error: No provider has been detected, please download the appropriate provider outlined during installation for this control to be enabled: " + ex.Message);
            }
        }

        /// <summary>
        /// Emits the client script that binds Aloha to the content div and attaches the editor
        /// data; isCallback picks between polling for the element and waiting on Aloha.ready.
        /// </summary>
        private void InitAloha(Control control, bool isCallback)
        {
            // Builds a jQuery .data call; for FolderID 12, ContentID 34, languages 1033 and 1033,
            // and resizing allowed, it yields folderId: 12, contentId: 34, contentLanguage: 1033,
            // defaultContentLanguage: 1033, disableImageResize: false, previouslyLoaded: true.
            StringBuilder dataString = new StringBuilder();
            dataString.AppendLine(".data('jallavikEditorData', {");
            dataString.AppendLine("   folderId: " + this.FolderID + ",");
            dataString.AppendLine("   contentId: " + this.ContentID + ",");
            dataString.AppendLine("   contentLanguage: " + this.ContentLanguage + ",");
            dataString.AppendLine("   defaultContentLanguage: " + this.DefaultContentLanguage + ",");
            // Written as the literal true or false so the value is a JavaScript boolean rather
            // than the C# "True" or "False".
            dataString.AppendLine("   disableImageResize: " + (this.DisableImageResize ? "true" : "false") + ",");
            dataString.AppendLine("   previouslyLoaded: true");
            dataString.AppendLine("});");
            // In a callback the page-ready event has already fired, so the editor is attached by
            // polling instead of through Aloha.ready.
            if (isCallback)
            {
                StringBuilder callBackJS = new StringBuilder();
                callBackJS.AppendLine("Jallavik.Controls.Editor.Aloha.isLoaded = true;");
                // On a callback for another owning control the element id is prefixed with that
                // control's ClientID and "_"; for this editor itself Selector is used alone.
                callBackJS.AppendLine("var jcb = Aloha.jQuery('#" + (control == this ? string.Empty : control.ClientID + "_") + this.Selector + "');");
                // Checks once per second until the element is in the DOM and the aloha jQuery
                // plugin is loaded, then binds it once and stops the timer.
                callBackJS.AppendLine("var initEICAloha = setInterval(function() {");
                callBackJS.AppendLine("        if (jcb.length > 0 && 'function' == typeof jcb.aloha) {");
                callBackJS.AppendLine("            jcb.aloha()" + dataString.ToString());
                callBackJS.AppendLine("            clearInterval(initEICAloha);");
                callBackJS.AppendLine("        }");
                callBackJS.AppendLine("}, 1000);");
                // The accumulated resource scripts are registered first in both branches so the
                // plugin text objects are set up along with the binding script.
                JavaScriptResolver.RegisterJavaScriptBlock(control, this._javaScriptBlockOnParse, false);
                JavaScriptResolver.RegisterJavaScriptBlock(control, callBackJS.ToString(), false);
            }
            else
            {
                // Example output for a Selector of "ctl00_Editor1_Content": Aloha.ready(function
                // () {Aloha.jQuery('#ctl00_Editor1_Content').aloha().data('jallavikEditorData',
                // {...});});
                this._javaScriptBlockOnReady += "Aloha.ready(function () {Aloha.jQuery('#" + this.Selector + "').aloha()" + dataString.ToString() + "});";
                JavaScriptResolver.RegisterJavaScriptBlock(control, this._javaScriptBlockOnParse, false);
                JavaScriptResolver.RegisterJavaScriptBlock(control, this._javaScriptBlockOnReady, true);
            }
            // The returned reference string is discarded; the call only makes the page register
            // its postback script for this control so RaisePostBackEvent can be reached.
            control.Page.ClientScript.GetPostBackEventReference(this, string.Empty);
        }

        /// <summary>
        /// Sets up the editor inside another control: resources and scripts are registered on that
        /// control, callback mode is always used, and the content div is added as its child.
        /// </summary>
        public void RenderContent(Control control)
        {
            this.RegisterResources(control);
            this.InitAloha(control, true);
            Html.Add(control, this.ContentControl);
        }

        /// <summary>
        /// Marks the request-wide context key on first use; it returns an empty string in both
        /// branches, so its result adds no text where callers append it.
        /// </summary>
        protected string createJallavikContextCmsObject()
        {
            // if created already, don't create again
            if (HttpContext.Current.Items["urn:Jallavik.Cms.Framework.UI.Controls.ZenteTo.Editor.Aloha.CmsContext"] == null)
            {
                HttpContext.Current.Items["urn:Jallavik.Cms.Framework.UI.Controls.ZenteTo.Editor.Aloha.CmsContext"] = true;

                return string.Empty;
            }
            else
            {
                return string.Empty;
            }
        }

        /// <summary>
        /// Turns a list of (property name, resource key) pairs into script that registers
        /// desiredNamespace.ResourceText and extends it with the localized strings.
        /// </summary>
        protected string getResourceTextJS(string desiredNamespace, List<KeyValuePair<string, string>> resources)
        {
            StringBuilder sbResourceTextJS = new StringBuilder();
            KeyValuePair<string, string> singleResource = new KeyValuePair<string, string>();
            string desiredNamespacePath = desiredNamespace + ".ResourceText";
            // Every entry but the last ends with a comma; for pairs (a,K1),(b,K2) the lines are "
            // a: 'text1'," and "    b: 'text2'". An empty list yields an empty object literal.
            string commaIfNotLast = ",";

            // create javascript object
            sbResourceTextJS.AppendLine("Jallavik.Namespace.Register('" + desiredNamespacePath + "');");
            // extend merges into any existing object, so several calls for the same namespace add
            // up, and a repeated key takes the value written last.
            sbResourceTextJS.AppendLine("$jallavik.extend(" + desiredNamespacePath + ", {");

            //iterate over Resource items, creating key value pairs
            for (int i = 0; i < resources.Count; i++)
            {
                singleResource = resources[i];
                if (i == resources.Count - 1)
                {
                    commaIfNotLast = string.Empty;
                }
                // The looked-up value is escaped for a single-quoted JavaScript string, while the
                // property name is inserted as given; an empty string is passed to GetResource as
                // its second argument.
                sbResourceTextJS.AppendLine(String.Format("    {0}: '{1}'" + commaIfNotLast, singleResource.Key, JavaScriptResolver.Escape(ResourceUtility.GetResource(singleResource.Value, string.Empty))));
            }

            // ends object
            sbResourceTextJS.AppendLine("});");
            return sbResourceTextJS.ToString();
        }

        protected KeyValuePair<string, string> createKeyValuePair(string key, string value)
        {
            return new KeyValuePair<string, string>(key, value);
        }
        /// <summary>
        /// Matching is by substring over the whole list, not by list entry, so "jallavik/embed" is
        /// also found inside a longer path such as "jallavik/embedded".
        /// </summary>
        protected bool isPluginNeeded(string pluginPath)
        {
            return this._toolbarConfigValue.Contains(pluginPath);
        }
        /// <summary>
        /// Returns only the resource-text scripts for the plugins in configValue, without building
        /// packages or touching _javaScriptBlockOnParse.
        /// </summary>
        public string GetPluginResources(string configValue)
        {
            String pluginResources = string.Empty;

            // Overwrites the shared plugin list and context service, so later isPluginNeeded or
            // package calls on this instance use configValue.
            this._toolbarConfigValue = configValue;
            this._cmsContextService = ServiceFactory.CreateCmsContextService();

            // Plugins are checked in the same fixed order as in addPluginPakagesToPackage, so the
            // scripts come out in the same sequence.
            if (isPluginNeeded("jallavik/editInContext"))
            {
                pluginResources += this.getEditInContextResources();
            }

            if (isPluginNeeded("jallavik/embed"))
            {
                pluginResources += this.getEmbedResources();
            }

            if (isPluginNeeded("jallavik/inspector"))
            {
                pluginResources += this.getInspectorResources();
            }

            if (isPluginNeeded("jallavik/library"))
            {
                pluginResources += this.getLibraryResources();
            }

            if (isPluginNeeded("jallavik/sourceview"))
            {
                pluginResources += this.getSourceViewResources();
            }

            if (isPluginNeeded("jallavik/translate"))
            {
                pluginResources += this.getTranslateResources();
            }

            if (isPluginNeeded("jallavik/template"))
            {
                // Unlike getTemplateJS, this path does not check the per-request template flag, so
                // the template text is returned on every call.
                pluginResources += this.getTemplateResources();
            }

            if (isPluginNeeded("jallavik/validator"))
            {
                pluginResources += this.getValidatorResources();
            }

            if (isPluginNeeded("jallavik/hyperlink"))
            {
                pluginResources += this.getLinkResources();
            }

            if (isPluginNeeded("jallavik/general"))
            {
                pluginResources += this.getGeneralResources();
            }

            return pluginResources;
        }

        /// <summary>
        /// Requires _toolbarConfigValue and _cmsContextService to be set, as RegisterResources does
        /// before calling it; each matching plugin adds one child package.
        /// </summary>
        protected void addPluginPakagesToPackage(Package controlPackage)
        {
            if (isPluginNeeded("jallavik/editInContext"))
            {
                controlPackage.Components.Add(this.getEditInContextJS());
            }

            if (isPluginNeeded("jallavik/embed"))
            {
                controlPackage.Components.Add(this.getEmbedJS());
            }

            if (isPluginNeeded("jallavik/inspector"))
            {
                controlPackage.Components.Add(this.getInspectorJS());
            }

            if (isPluginNeeded("jallavik/library"))
            {
                controlPackage.Components.Add(this.getLibraryJS());
            }

            if (isPluginNeeded("jallavik/sourceview"))
            {
                controlPackage.Components.Add(this.getSourceViewJS());
            }

            if (isPluginNeeded("jallavik/translate"))
            {
                controlPackage.Components.Add(this.getTranslateJS());
            }

            if (isPluginNeeded("jallavik/template"))
            {
                controlPackage.Components.Add(this.getTemplateJS());
            }

            if (isPluginNeeded("jallavik/validator"))
            {
                controlPackage.Components.Add(this.getValidatorJS());
            }

            if (isPluginNeeded("jallavik/hyperlink"))
            {
                controlPackage.Components.Add(this.getLinkJS());
            }

            if (isPluginNeeded("jallavik/general"))
            {
                controlPackage.Components.Add(this.getGeneralResourcesJS());
            }
        }

        /// <summary>
        /// Get the required JS to register with the page for this component.
        /// </summary>
        protected Package getEditInContextJS()
        {
            Package returnValue = new Package();

            // These three shared packages come first so the namespace, JSON and CMS context
            // helpers are in the package before the plugin script runs.
            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.JSON,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms
            };

            // Queues the resource text for InitAloha to emit rather than registering it here.
            this._javaScriptBlockOnParse += getEditInContextResources();

            return returnValue;
        }
        /// <summary>
        /// Writes two namespaces: the plugin's own button and message text, and a "file" entry
        /// under the shared Tabs namespace.
        /// </summary>
        private string getEditInContextResources()
        {
            string returnValue = string.Empty;
            List<KeyValuePair<string, string>> resourcesEditInContext = new List<KeyValuePair<string, string>>();
            resourcesEditInContext.Add(createKeyValuePair("saveButtonTitle", "Aloha_Plugins_Save_buttonTitle"));
            resourcesEditInContext.Add(createKeyValuePair("cancelButtonTitle", "Aloha_Plugins_Cancel_buttonTitle"));
            resourcesEditInContext.Add(createKeyValuePair("onbeforeunloadMessage", "Aloha_Plugins_OnbeforeUnloadMessage"));
            resourcesEditInContext.Add(createKeyValuePair("onblurMessage", "Aloha_Plugins_OnblurMessage"));
            returnValue = returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.EditInContext", resourcesEditInContext);
            List<KeyValuePair<string, string>> resourcesTab = new List<KeyValuePair<string, string>>();
            resourcesTab.Add(createKeyValuePair("file", "Aloha_Tabs_File"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Tabs", resourcesTab);
        }
        /// <summary>
        /// Needs jQuery UI dialog and resizable support plus the embed plugin stylesheet under
        /// UIPath; _cmsContextService must already be set or building the CSS path fails.
        /// </summary>
        protected Package getEmbedJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/embed/css/embed-plugin.css", BrowserTarget.Generic)
            };

            this._javaScriptBlockOnParse += getEmbedResources();

            return returnValue;
        }
        /// <summary>
        /// The seven entries become properties of
        /// Jallavik.Controls.Editor.Aloha.Plugins.Embed.ResourceText in the order listed.
        /// </summary>
        private string getEmbedResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("panelTitle", "Aloha_Plugins_Embed_panelTitle"));
            resources.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_Embed_buttonTitle"));
            resources.Add(createKeyValuePair("canceltext", "Aloha_Plugins_Embed_canceltext"));
            resources.Add(createKeyValuePair("embedtext", "Aloha_Plugins_Embed_embedtext"));
            resources.Add(createKeyValuePair("errorMessage1", "Aloha_Plugins_Embed_errorMessage1"));
            resources.Add(createKeyValuePair("errorMessage2", "Aloha_Plugins_Embed_errorMessage2"));
            resources.Add(createKeyValuePair("instructionMessage", "Aloha_Plugins_Embed_instructionMessage"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Embed", resources);
        }
        /// <summary>
        /// Adds the localization context package as well as the CMS context, along with dialog
        /// support and the inspector stylesheet.
        /// </summary>
        protected Package getInspectorJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Localization,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/inspector/css/inspector.css", BrowserTarget.Generic)
            };

            this._javaScriptBlockOnParse += getInspectorResources();

            return returnValue;
        }
        private string getInspectorResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("review", "Aloha_Tabs_Review"));
            resources.Add(createKeyValuePair("imageEdit", "Aloha_Plugins_Inspector_ImageEdit_buttonTitle"));
            resources.Add(createKeyValuePair("modalTitle", "Aloha_Plugins_Inspector_ImageEdit_ModalTitle"));
            // The inspector's text goes into the shared Tabs namespace rather than a plugin
            // namespace, so its review key is the same one the source view, translate and
            // validator plugins write.
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Tabs", resources);
        }
        /// <summary>
        /// Needs no dialog or CSS package, only the namespace, CMS and localization context
        /// packages.
        /// </summary>
        protected Package getLinkJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Localization
            };

            this._javaScriptBlockOnParse += this.getLinkResources();

            return returnValue;
        }
        /// <summary>
        /// Supplies the link dialog's labels, tooltips and target options; the left-hand names are
        /// the properties the client reads from Plugins.Link.ResourceText.
        /// </summary>
        private string getLinkResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("buttonAddlinkTooltip", "Aloha_Plugins_Link_buttonTitle_addlinkTooltip"));
            resources.Add(createKeyValuePair("buttonRemovelinkTooltip", "Aloha_Plugins_Link_removelinkTooltip"));
            resources.Add(createKeyValuePair("newlinkDefaulttext", "Aloha_Plugins_Link_defaultText"));
            resources.Add(createKeyValuePair("floatingmenuTabLink", "Aloha_Plugins_Link_tabTitle"));
            resources.Add(createKeyValuePair("targetSelf", "Aloha_Plugins_Link_targetSelf"));
            resources.Add(createKeyValuePair("targetBlank", "Aloha_Plugins_Link_targetBlank"));
            resources.Add(createKeyValuePair("targetParent", "Aloha_Plugins_Link_targetParent"));
            resources.Add(createKeyValuePair("targetTop", "Aloha_Plugins_Link_targetTop"));
            resources.Add(createKeyValuePair("targetFramename", "Aloha_Plugins_Link_targetFramename"));
            resources.Add(createKeyValuePair("targetLegend", "Aloha_Plugins_Link_targetLegend"));
            resources.Add(createKeyValuePair("titleLegend", "Aloha_Plugins_Link_titleLegend"));
            resources.Add(createKeyValuePair("targetDescription", "Aloha_Plugins_Link_targetDescription"));
            resources.Add(createKeyValuePair("typeLabel", "Aloha_Plugins_Link_typeLabel"));
            resources.Add(createKeyValuePair("linkLabel", "Aloha_Plugins_Link_linkLabel"));
            resources.Add(createKeyValuePair("bookmarkLabel", "Aloha_Plugins_Link_bookmarkLabel"));
            resources.Add(createKeyValuePair("bookmarkNameLabel", "Aloha_Plugins_Link_bookmarkNameLabel"));
            resources.Add(createKeyValuePair("existingBookmarkLabel", "Aloha_Plugins_Link_existingBookmarkLabel"));
            resources.Add(createKeyValuePair("urlLabel", "Aloha_Plugins_Link_urlLabel"));
            resources.Add(createKeyValuePair("urlOption", "Aloha_Plugins_Link_urlOption"));
            resources.Add(createKeyValuePair("bookmarkOption", "Aloha_Plugins_Link_bookmarkOption"));
            resources.Add(createKeyValuePair("orNew", "Aloha_Plugins_Link_orNew"));
            resources.Add(createKeyValuePair("bookmarkDefaultText", "Aloha_Plugins_Link_bookmarkDefaultText"));
            resources.Add(createKeyValuePair("buttonAddbookmarkTooltip", "Aloha_Plugins_Link_buttonTitle_addbookmarkTooltip"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Link", resources);
        }
        /// <summary>
        /// Adds the library plugin stylesheet from UIPath along with dialog and resizable support.
        /// </summary>
        protected Package getLibraryJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/library/css/library-plugin.css", BrowserTarget.Generic)
            };

            this._javaScriptBlockOnParse += getLibraryResources();

            return returnValue;
        }
        private string getLibraryResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_Library_buttonTitle"));
            resources.Add(createKeyValuePair("modalTitle", "Aloha_Plugins_Library_ModalTitle"));
            // The trailing newline separates this block from whatever resource script is appended
            // after it.
            return returnValue + (this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Library", resources) + Environment.NewLine);
        }
        /// <summary>
        /// Uses the same three shared packages as the link and general plugins.
        /// </summary>
        protected Package getSourceViewJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Localization
            };

            this._javaScriptBlockOnParse += getSourceViewResources();

            return returnValue;
        }
        private string getSourceViewResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resourcesSourceViewer = new List<KeyValuePair<string, string>>();
            resourcesSourceViewer.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_SourceViewer_buttonTitle"));
            resourcesSourceViewer.Add(createKeyValuePair("findAndReplace", "Aloha_Plugins_SourceViewer_findAndReplace"));
            resourcesSourceViewer.Add(createKeyValuePair("findLabel", "Aloha_Plugins_SourceViewer_findLabel"));
            resourcesSourceViewer.Add(createKeyValuePair("findNextButton", "Aloha_Plugins_SourceViewer_findNextButton"));
            resourcesSourceViewer.Add(createKeyValuePair("noActiveEditable", "Aloha_Plugins_SourceViewer_noActiveEditable"));
            resourcesSourceViewer.Add(createKeyValuePair("panelTitle", "Aloha_Plugins_SourceViewer_panelTitle"));
            resourcesSourceViewer.Add(createKeyValuePair("replaceButton", "Aloha_Plugins_SourceViewer_replaceButton"));
            resourcesSourceViewer.Add(createKeyValuePair("replaceLabel", "Aloha_Plugins_SourceViewer_replaceLabel"));
            resourcesSourceViewer.Add(createKeyValuePair("replaceAllButton", "Aloha_Plugins_SourceViewer_replaceAllButton"));
            List<KeyValuePair<string, string>> resourcesTab = new List<KeyValuePair<string, string>>();
            resourcesTab.Add(createKeyValuePair("review", "Aloha_Tabs_Review"));
            // The two blocks are concatenated without a separator; each already ends with a line
            // break from AppendLine.
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.SourceViewer", resourcesSourceViewer) + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Tabs", resourcesTab);
        }

        /// <summary>
        /// Present whenever jallavik/general is listed, which includes the built-in fallback list.
        /// </summary>
        protected Package getGeneralResourcesJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Localization
            };

            this._javaScriptBlockOnParse += getGeneralResources();

            return returnValue;
        }
        /// <summary>
        /// Registers the close label and the message shown when no editor has focus under
        /// Plugins.General.
        /// </summary>
        private string getGeneralResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("CloseLabel", "Aloha_Plugins_General_ResourceText_closeLabel"));
            resources.Add(createKeyValuePair("EditorNotInFocus", "Aloha_Plugins_General_ResourceText_EditorNotInFocus"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.General", resources);
        }
        /// <summary>
        /// The resource text is added at most once per request across all editor instances, keyed
        /// on an HttpContext item; the package itself is returned on every call.
        /// </summary>
        protected Package getTemplateJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/template/css/template-plugin.css", BrowserTarget.Generic)
            };
            // The first editor in a request sets the flag and queues the text; later editors skip
            // it, relying on the first editor's emitted script.
            if (HttpContext.Current.Items["urn:Jallavik.Cms.Framework.UI.Controls.ZenteTo.Aloha.Template"] == null)
            {
                HttpContext.Current.Items["urn:Jallavik.Cms.Framework.UI.Controls.ZenteTo.Aloha.Template"] = true;
                this._javaScriptBlockOnParse += this.getTemplateResources();
            }

            return returnValue;
        }
        /// <summary>
        /// No context marker call here, unlike the other resource builders; the result is three
        /// template strings only.
        /// </summary>
        private string getTemplateResources()
        {
            string returnValue = string.Empty;
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("panelTitle", "Aloha_Plugins_Template_panelTitle"));
            resources.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_Template_buttonTitle"));
            resources.Add(createKeyValuePair("noText", "Aloha_Plugins_Template_noText"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Template", resources);
        }
        /// <summary>
        /// Mirrors the embed and library builders, with the translate plugin stylesheet.
        /// </summary>
        protected Package getTranslateJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/translate/css/translate-plugin.css", BrowserTarget.Generic)
            };

            this._javaScriptBlockOnParse += getTranslateResources();

            return returnValue;
        }
        /// <summary>
        /// Writes the plugin's button and modal titles plus a review entry under the shared Tabs
        /// namespace.
        /// </summary>
        private string getTranslateResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resourcesSourceViewer = new List<KeyValuePair<string, string>>();
            resourcesSourceViewer.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_Translate_buttonTitle"));
            resourcesSourceViewer.Add(createKeyValuePair("modalTitle", "Aloha_Plugins_Translate_ModalTitle"));
            List<KeyValuePair<string, string>> resourcesTab = new List<KeyValuePair<string, string>>();
            resourcesTab.Add(createKeyValuePair("review", "Aloha_Tabs_Review"));
            // The Tabs resources share the Jallavik.Controls.Editor.Aloha.Tabs namespace with
            // other plugins. Because extend merges properties, a later plugin writing the same key
            // overwrites the earlier value.
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Translate", resourcesSourceViewer) + Environment.NewLine + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Tabs", resourcesTab);
        }

        /// <summary>
        /// Adds the XML helper package on top of the dialog packages and the validator stylesheet.
        /// </summary>
        protected Package getValidatorJS()
        {
            Package returnValue = new Package();

            returnValue.Components = new List<Component> {
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Namespace,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Context.Cms,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Dialog,
                 Jallavik.Cms.Framework.UI.Packages.jQuery.jQueryUI.Resizable,
                 Jallavik.Cms.Framework.UI.Packages.Jallavik.Xml,
                 Framework.UI.CssResolver.Create(this._cmsContextService.UIPath + "/js/Jallavik/Controls/ZenteTo/Editor/Aloha/plugins/jallavik/validator/css/validator-plugin.css", BrowserTarget.Generic)
            };

            this._javaScriptBlockOnParse += getValidatorResources();

            return returnValue;
        }
        /// <summary>
        /// Provides panel, button and modal text, labels for the XHTML and HTML5 choices, and the
        /// shared review tab entry.
        /// </summary>
        private string getValidatorResources()
        {
            string returnValue = string.Empty;
            returnValue += this.createJallavikContextCmsObject();
            List<KeyValuePair<string, string>> resources = new List<KeyValuePair<string, string>>();
            resources.Add(createKeyValuePair("panelTitle", "Aloha_Plugins_Validator_panelTitle"));
            resources.Add(createKeyValuePair("buttonTitle", "Aloha_Plugins_Validator_buttonTitle"));
            resources.Add(createKeyValuePair("typeXHtml", "Aloha_Plugins_Validator_XHTMLLabel"));
            resources.Add(createKeyValuePair("typeHtml5", "Aloha_Plugins_Validator_HTML5Label"));
            resources.Add(createKeyValuePair("modalTitle", "Aloha_Plugins_Validator_ModalTitle"));
            List<KeyValuePair<string, string>> resourcesTab = new List<KeyValuePair<string, string>>();
            resourcesTab.Add(createKeyValuePair("review", "Aloha_Tabs_Review"));
            return returnValue + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Plugins.Validator", resources) + this.getResourceTextJS("Jallavik.Controls.Editor.Aloha.Tabs", resourcesTab);
        }

        #region IPostBackEventHandler Members

        /// <summary>
        /// Raised from RaisePostBackEvent when the client posts back to this control.
        /// </summary>
        public event EventHandler<EditorCommandEventArgs> ButtonCommand;

        /// <summary>
        /// Does nothing when no handler is attached; otherwise the argument, if present, must be a
        /// JSON object of string values.
        /// </summary>
        public void RaisePostBackEvent(String eventArgument)
        {
            // Must raise ButtonCommand on postback
            if (ButtonCommand != null)
            {
                EditorCommandEventArgs e = new EditorCommandEventArgs();
                if (!String.IsNullOrEmpty(eventArgument))
                {
                    // For example, an argument of {"a":"1","b":"2"} gives Data["a"] = "1" and
                    // Data["b"] = "2"; text that is not valid JSON makes DeserializeObject throw
                    // before any handler runs.
                    e.Data = JsonConvert.DeserializeObject<Dictionary<string, string>>(eventArgument);
                }
                // Handlers are invoked with this editor as sender; Data stays unset when the
                // argument was null or empty.
                ButtonCommand(this, e);
            }

        }

        /// <summary>
        /// Reverses ConvertJSForView: for example &lt;textarea
        /// class="JallavikScriptBlock"&gt;x&lt;/textarea&gt; becomes &lt;script
        /// &gt;x&lt;/script&gt;, then &lt;script&gt;x&lt;/script&gt;, after which entities inside
        /// each script are decoded.
        /// </summary>
        public static string ConvertJSForPublish(String content)
        {
            // This matches a textarea whose class is JallavikScriptBlock, the form
            // ConvertJSForView produces for editing. The other attributes ($1, $2) and the body
            // ($3) move onto a script tag. The match is case-insensitive and non-greedy, so each
            // textarea pairs with its nearest closing tag.
            Regex r = new Regex("<\\s*textarea([^>]+)class\\s*=\\s*\"JallavikScriptBlock\"?([\\s\\S]*?)>([\\s\\S]*?)(<\\/textarea[^>]*>)",
                RegexOptions.IgnoreCase);
            content = r.Replace(
                content,
                "<script$1$2>$3</script>");
            // A textarea whose only other attribute was the class leaves a single space as $1,
            // producing "<script >", which this line tidies.
            content = content.Replace(@"<script >", @"<script>");
            return RemoveEncodingWithinJavaScriptTags(content);
        }

        /// <summary>
        /// Copies content while decoding &amp;amp;, &amp;lt; and &amp;gt; only between each
        /// "&lt;script" and the next "&lt;/script&gt;"; text outside those ranges is kept as is.
        /// </summary>
        private static string RemoveEncodingWithinJavaScriptTags(string content)
        {
            string returnValue = content;
            string scriptBeginTag = @"<script";
            string scriptEndTag = @"</script>";
            // Content without "<script" is returned unchanged, which also covers null and empty
            // input.
            if (!string.IsNullOrEmpty(content) && content.Contains(scriptBeginTag))
            {
                int indexOffset = 0;
                int jsEndLength = scriptEndTag.Length;
                StringBuilder newHtml = new StringBuilder();
                // Example: "A<script>x &lt; y</script>B" copies "A", decodes the script to
                // "<script>x < y</script>", finds no further start, and appends "B".
                int indexOfJsStart = content.IndexOf(scriptBeginTag);
                if (indexOfJsStart >= 0)
                {
                    newHtml.Append(content.Substring(0, indexOfJsStart));
                    int indexOfJsEnd = content.IndexOf(scriptEndTag, indexOfJsStart);
                    while (indexOfJsEnd > indexOfJsStart && indexOfJsStart >= indexOffset)
                    {
                        // Only &amp;, &lt; and &gt; are decoded, and &amp; goes first. For
                        // example, "a &lt; b &amp;&amp; c" becomes "a < b && c". The order means
                        // "&amp;lt;" turns into "<", not "&lt;".
                        newHtml.Append(content.Substring(indexOfJsStart, indexOfJsEnd + jsEndLength - indexOfJsStart)
                            .Replace(@"&amp;", @"&")
                            .Replace(@"&lt;", @"<")
                            .Replace(@"&gt;", @">"));
                        // indexOffset moves past the closing tag just handled, so each search for
                        // the next script starts after it.
                        indexOffset = indexOfJsEnd + jsEndLength;
                        // When no further script exists, IndexOf returns -1, which is below
                        // indexOffset and ends the loop.
                        indexOfJsStart = content.IndexOf(scriptBeginTag, indexOffset);
                        if (indexOfJsStart >= indexOffset)
                        {
                            if ((indexOfJsEnd + jsEndLength + 1) < indexOfJsStart)
                            {
                                newHtml.Append(content.Substring(indexOfJsEnd + jsEndLength, indexOfJsStart - (indexOfJsEnd + jsEndLength)));
                            }
                            // The end tag is searched from the new start so the pairs are taken in
                            // order.
                            indexOfJsEnd = content.IndexOf(scriptEndTag, indexOfJsStart);
                        }
                    }
                }
                // Appends whatever follows the last handled closing tag.
                newHtml.Append(content.Substring(indexOffset));
                returnValue = newHtml.ToString();
            }
            return returnValue;
        }

        /// <summary>
        /// Prepares stored HTML for editing by renaming every script element to a textarea marked
        /// with the JallavikScriptBlock class, keeping its text.
        /// </summary>
        public static string ConvertJSForView(String content)
        {

            HtmlAgilityPack.HtmlDocument doc = new HtmlAgilityPack.HtmlDocument();
            doc.LoadHtml(content);
            // Empty elements are written in closed form and tag names keep their original case in
            // the output.
            doc.OptionWriteEmptyNodes = true;
            doc.OptionOutputOriginalCase = true;
            // ElementsFlags is a static HtmlAgilityPack table, so this setting stays in effect for
            // every later parse in the process.
            HtmlAgilityPack.HtmlNode.ElementsFlags["option"] = HtmlAgilityPack.HtmlElementFlag.Closed;

            HtmlAgilityPack.HtmlNodeCollection nodes = doc.DocumentNode.SelectNodes("//script");

            // SelectNodes returns null rather than an empty collection when the document has no
            // script elements.
            if (nodes != null)
            {
                foreach (HtmlAgilityPack.HtmlNode node in nodes)
                {
                    // Renaming script to textarea keeps the editor from running embedded scripts
                    // while still holding their text. The JallavikScriptBlock class is the marker
                    // ConvertJSForPublish looks for to reverse this.
                    node.Name = "textarea";
                    // Replaces any existing class on the script, so the original class value does
                    // not survive a round trip through ConvertJSForPublish.
                    node.SetAttributeValue("class", "JallavikScriptBlock");
                }
            }
            // The whole document is serialized again, so markup outside the scripts also passes
            // through the parser's normalization.
            return doc.DocumentNode.OuterHtml;
        }

        /// <summary>
        /// Parses the HTML and writes it back through HtmlAgilityPack's XML output mode.
        /// </summary>
        public static string ConvertToXHTML(String content)
        {

            HtmlAgilityPack.HtmlDocument doc = new HtmlAgilityPack.HtmlDocument();
            doc.LoadHtml(content);
            doc.OptionOutputAsXml = true;
            return doc.DocumentNode.OuterHtml;
        }

        #endregion
    }
}
