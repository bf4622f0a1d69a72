namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Concurrent;
    using System.Linq;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Web.Script.Serialization;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using System.Web.UI.WebControls;

    using Jallavik.Cms.Framework.UI.Registration;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    /// Encapsulates all the information about an individual Javascript file.
    /// </summary>
    public class JavaScriptResolver : File
    {
        #region Constants
        /// <summary>
        /// The three block IDs name script blocks registered through the AJAX API or added during
        /// callbacks; ScriptBlockID is passed through RegisterUtilities.UniqueId so that repeated
        /// blocks on one page get distinct IDs.
        /// </summary>
        private const string AjaxCallbackScriptBlockID = "JallavikAjaxCallbackScriptBlock";
        private const string AjaxPostBackScriptBlockID = "JallavikAjaxPostBackScriptBlock";
        private const string ScriptBlockID = "JallavikScriptBlock";

        private const string JavaScriptBlockInvalidOperationErrorMessage = "Jallavik.Cms.Framework.UI.JavaScript.RegisterJavaScriptBlock() cannot register javascript block - ControlCollection is read only.  Control: {0}, ID: {1}";
        private const string JavaScriptInvalidOperationErrorMessage = "Jallavik.Cms.Framework.UI.JavaScript.Register() cannot register javascript - ControlCollection is read only.  Control: {0}, ID: {1}";
        #endregion

        #region Fields
        /// <summary>
        /// Shared lock object for callers in this namespace; nothing in this class takes it.
        /// </summary>
        internal static readonly object threadlock = new object();

        /// <summary>
        /// Built on first read and then kept for the life of the app domain, so a later change to
        /// the UI path is not picked up until restart.
        /// </summary>
        private static string _HandlerPath = string.Empty;
        /// <summary>
        /// Static, so the first value read from configuration applies to every request until the
        /// app domain restarts.
        /// </summary>
        private static bool? allowRegister;
        /// <summary>
        /// Per instance and nullable, so an explicit set wins over configuration, and configuration
        /// is only read when nothing was set.
        /// </summary>
        private bool? aggregate;
        private bool? minify; 
        #endregion

        #region Properties

        /// <summary>
        /// The registration handler path 
        /// </summary>
        public static string HandlerPath
        {
            get
            {
                // Unsynchronized lazy init; concurrent first requests may each build the string,
                // but they build the same value.
                if (string.IsNullOrEmpty(_HandlerPath))
                {
                    // The trailing "id=" means callers must append the file ID, e.g. UIPath "/cms"
                    // gives "/cms/js/jallavik.javascript.ashx?id=" plus ID.
                    _HandlerPath = ServiceFactory.CreateCmsContextService().UIPath + "/js/jallavik.javascript.ashx?id=";
                }

                return _HandlerPath;
            }
        }

        /// <summary>
        /// Configuration Service 
        /// </summary>
        private static IUiConfigurationService ConfigurationService
        {
            get
            {
                // The configuration service is cached under a fixed key, so every resolver shares
                // one instance until the cache evicts it.
                var simpleCache = ServiceFactory.CreateCacheService();
                const string UiConfigurationCacheKey = "urn:Jallavik:Registration:Javascript:ConfigurationService";

                var configurationService = simpleCache.Get<IUiConfigurationService>(UiConfigurationCacheKey);

                if (configurationService == null)
                {
                    configurationService = ServiceFactory.CreateUiConfigurationService();
                    simpleCache.Set(UiConfigurationCacheKey, configurationService);
                }

                return configurationService;
            }
        }

        /// <summary>
        /// property that gets cached value from configuration.
        /// </summary>
        private static bool AllowRegister
        {
            get
            {
                // Read once per app domain; with the flag false every Register call returns at
                // once without validating the path.
                if (!allowRegister.HasValue)
                {
                    allowRegister = ConfigurationService.AllowJavaScriptRegistration;
                }
                return allowRegister.Value;
            }
        }

        /// <summary>
        /// Enables or disables JavaScript aggregation.
        /// </summary>
        public bool Aggregate
        {
            get
            {
                // Configuration is read only when no explicit value was set; remote files force
                // this to false in Register.
                if (!aggregate.HasValue)
                {
                    aggregate = ConfigurationService.AllowJavaScriptAggregation;
                }

                return aggregate.Value;
            }

            set
            {
                aggregate = value;
            }
        }
       
        /// <summary>
        /// Enables or disables JavaScript minification
        /// </summary>
        public bool Minify 
        {
            get
            {
                // Same lazy pattern as Aggregate: an explicit set, including the false forced for
                // remote files, overrides configuration.
                if (!minify.HasValue)
                {
                    minify = ConfigurationService.AllowJavaScriptMinification;
                }
        
                return minify.Value;
            }
        
            set 
            {
                minify = value;
            }
        }
        #endregion

        #region Public

        #region Static Parent Methods

        /// <summary>
        /// Registers a .js file to be included in the HTML instead of a javascript block that loads the file as a javascript tag. A .js file must be registered by an ems file.
        /// </summary>
        /// <param name="control">control to be registered - use Page</param>
        /// <param name="path">location of .js file in the format '/path/OnDemand/js/functions.js'</param>
        /// <param name="aggregate">aggregate with other js files</param>
        public static void Register(Control control, string path, bool aggregate = true)
        {
            // Only Error-level registration failures reach the caller; Warning-level ones are
            // logged and the page goes on without the file.
            try
            {
                // A fresh instance per call, so Aggregate and Minify start unset and come from
                // configuration.
                JavaScriptResolver js = new JavaScriptResolver() { Path = path };
                // Public callers never prepend; prepending is reserved for package registration.
                js.Register(control, aggregate, false);
            }
            catch (RegistrationException e)
            {
                // Same filter as the static overload: rethrow errors, log the rest.
                if (e.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Log(e);
                }
            }
        }
        #endregion

        #region Parent Members

        /// <summary>
        /// Registers an instance of the JavaScript class
        /// </summary>
        /// <param name="control">control to be registered</param>
        public override void Register(Control control)
        {
            try
            {
                // Aggregation defaults to on for this overload.
                this.Register(control, true, false);
            }
            catch (RegistrationException e)
            {
                if (e.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Log(e);
                }
            }
        }

        /// <summary>
        /// Registers an instance of the JavaScript class
        /// </summary>
        /// <param name="control">control to be registered</param>
        /// <param name="aggregate">aggregate with other js files</param>
        public override void Register(Control control, bool aggregate = true)
        {
            try
            {
                this.Register(control, aggregate, false);
            }
            catch (RegistrationException e)
            {
                if (e.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Log(e);
                }
            }
        }

        /// <summary>
        /// Registers an instance of the javascript class internally.
        /// </summary>
        /// <param name="control">The control to register.</param>
        /// <param name="aggregate">Aggregate with other files.</param>
        /// <param name="prepend">Prepend the file when rendered.</param>
        internal override void Register(Control control, bool aggregate, bool prepend)
        {
            // Outside a web request there is no page to write to, and when registration is turned
            // off nothing is done, not even path checks.
            if (HttpContext.Current == null || !AllowRegister)
            {
                return;
            }

            // Resolves the control that scripts are added to; this happens before the path is
            // touched.
            var findControl = RegisterUtilities.ValidatePageHead(control);
            // The ID comes from the path as given, before it is expanded, so the same file always
            // maps to the same ID.
            ID = RegisterUtilities.GetId(Path);          
            bool fileExists = true;

            // Determine if the path returns a valid object
            var cmsContextService = ServiceFactory.CreateCmsContextService();
            // Only paths that can be cached are checked on disk; others, such as remote URLs, are
            // taken as existing.
            if (RegisterUtilities.IsCacheable(Path, cmsContextService))
            {                
                // Expand to a full path so the cached existence check and the later MapPath use
                // the same form.
                Path = RegisterUtilities.GetFullPath(Path);

                // Use the simple cache to reduce file hits.
                // Validate the absolute uri.
                Nullable<bool> exists = null;
                // The existence result is cached per file ID, so a file added or removed after the
                // first check is not seen until that entry leaves the cache.
                string cacheKey = RegisterUtilities.GetFileExistsCacheKey(ID).AbsoluteUri;
                var simpleCache = ServiceFactory.CreateCacheService();
                exists = simpleCache.Get<bool?>(cacheKey);
                // Null means "not checked yet"; a cached false is kept, so a missing file is not
                // probed on disk again.
                if(exists == null)
                {
                    string mappedPath = cmsContextService.MapPath(Path);
                    exists = System.IO.File.Exists(mappedPath);
                    simpleCache.Set<bool?>(cacheKey, exists);
                }

                fileExists = exists.Value;

            }
            else
            {
                // Can't cache or combine remote files.
                Aggregate = false;
                // Remote content cannot be read locally to merge or shrink, so both are forced off
                // on this instance.
                Minify = false;
            }

            // The file does not exist
            if (!fileExists)
            {
                // A missing local file is always an Error level, so the public wrappers rethrow
                // it.
                throw new RegistrationException(RegisterUtilities.GetInvalidPathErrorMessage(ID, Path, control), RegistrationException.Level.Error);
            }

            // Validation runs only after the existence check passes, for the path in its expanded
            // form.
            RegisterUtilities.ValidatePath(control, ID, Path, RegisterUtilities.ComponentType.Js);

            // Check if a control with the same ID already exists.
            if (!RegisterUtilities.IsRegistered(control, ID, Path))
            {   
                // A file whose ID or path is already on the page is skipped, so registering twice
                // adds one script tag.
                this.RegisterFile(findControl, control, aggregate, prepend);              
            }
        }

        /// <summary>
        /// Log a registration exception depending on its level.
        /// </summary>
        /// <param name="exception">
        /// The exception to log. 
        /// </param>
        public static void Log(RegistrationException exception)
        {
            // Only warnings are written; Error-level exceptions are left for the caller to
            // rethrow.
            ILogService logService = RegistrationFactory.CreateLogService();

            RegistrationException.Level logLevel = exception.LogLevel;

            switch (logLevel)
            {
                case RegistrationException.Level.Warning:
                    logService.WriteWarning(exception.Message);
                    break;

                // Deliberately not logged here, so each error surfaces once, as the rethrown
                // exception.
                case RegistrationException.Level.Error:
                    //// Allow this to propagate to the UI so we don't eat important errors accidentally
                    break;
            }
        }
        #endregion
        #endregion

        #region Non-Public

        /// <summary>
        /// Registers the file. 
        /// </summary>
        /// <param name="header">
        /// The header. 
        /// </param>
        /// <param name="control">
        /// The js 
        /// </param>
        private void RegisterFile(Control header, Control control, bool aggregate, bool prepend)
        {
            // Full page loads write into the header's control tree; partial postbacks and
            // callbacks go through the AJAX paths below.
            if (!RegisterUtilities.IsAjax(header))
            {
                // Standard handling of a file via Javascript include.
                // If not, it needs to be added through a partial postback or callback. 
                if (header.Controls.IsReadOnly)
                {
                    
                    // Cancel adding of script if this control's registration doesn't happen until later in 
                    // MVC/razor lifecycle. This effects core methods for component being put in wrong point of page
                    // and duplicate functionality for calling the component.
                    return;
                }

                // Returns at once so the AJAX paths below never also run for a full page load.
                this.AddScript(header, control, aggregate, prepend); 
                return;
            }                

            /* JALLAVIK-7616
             * AJAX handling
             * ControlCollection can be read only, so we ask the AJAX API
             * postback = RegisterClientScriptBlock, includes with RegisterClientScriptInclude
             * callback = Render out a Script tag and then use that in the renderer. 
             * 
             */
            try
            {                
                // Returns only when there is no page at all; with a page but no ScriptManager it
                // goes on.
                if (((control.Page == null) && (ScriptManager.GetCurrent(control.Page) == null)))
                {
                    return;
                }
                
                // ScriptManager is active, so we need to use their API instead of ITemplate->Controls
                string filePath = this.Path;                
                // Minification alone also sends the file through the handler, because only the
                // handler serves cached or minified content.
                if ((aggregate && this.Aggregate) || this.Minify)
                {
                    // Fills the content cache first so the handler can serve this ID when the
                    // browser asks for it.
                    JallavikJsControl.CacheJs(control, ID, this.Minify);                    
                    // For example, ID "abc" becomes HandlerPath + "abc", that is
                    // ".../jallavik.javascript.ashx?id=abc".
                    filePath = JavaScriptResolver.HandlerPath + this.ID;
                }

                if (control.Page.IsCallback)
                {                    
                    try  // callback
                    {    
                        JallavikJsControl readonlyControl;
                        // Handler URLs already have a query string, so the flag is added with "&";
                        // plain file paths get "?".
                        if (filePath.Contains("?"))
	                    {
		                    readonlyControl = JallavikJsControl.Create(filePath + "&callback=true");
                            control.Controls.Add(readonlyControl);
                        }
                        else
                        {
                            readonlyControl = JallavikJsControl.Create(filePath + "?callback=true");
                            control.Controls.Add(readonlyControl);
                        }
                    }
                    catch (Exception ex)
                    {
                        // If we shouldn't register, we are being careless with this exception
                        if (control.Controls.IsReadOnly)
                        {
                            // The read-only case gets the control type and ID added to the
                            // message; the original stack trace is lost in both branches.
                            throw new InvalidOperationException(String.Format(JavaScriptInvalidOperationErrorMessage, control.GetType().ToString(), ID) + Environment.NewLine + ex.Message);
                        }
                        else
                        {
                            throw new InvalidOperationException(ex.Message);
                        }
                    }
                }
                else  // all ajax
                {    
                    var controlToSwallowJsBlocks = (JallavikJsBlockControl.Create(this.ID));
                    // Empty comments stop the CDATA wrapper from reaching the markup that is sent
                    // back to the browser.
                    controlToSwallowJsBlocks.ChangeProtectiveComments("", ""); // force it to always wrap with a protective wrapper.  Those will be removed when not in an ajax environment
                    // The ID and path are put into the script literal unescaped, so both must not
                    // contain double quotes.
                    controlToSwallowJsBlocks.AddCode(this.ID, "Jallavik.ClientManager.add({\"id\":\"" + this.ID + "\", \"path\":\"" + filePath + "\", \"mode\":\"postback\"});");
                    controlToSwallowJsBlocks.IsJsBlock = true;
                    // The add call runs at once, not deferred to ready, so the client manager sees
                    // the file right away.
                    controlToSwallowJsBlocks.JallavikReady = false;
                    
                    StringBuilder stringBuilder = new StringBuilder();
                    HtmlTextWriter writer = new HtmlTextWriter(new System.IO.StringWriter(stringBuilder));
                    // Rendered to a string because ScriptManager accepts only script text, not
                    // controls.
                    controlToSwallowJsBlocks.RenderControl(writer);

                    // Keyed by the file ID, so ScriptManager drops a second block with the same
                    // key on the same request.
                    ScriptManager.RegisterClientScriptBlock(control.Page, typeof(Page), controlToSwallowJsBlocks.ID, stringBuilder.ToString(), false);
                }                
            }
            catch (ApplicationException ex)
            {
                // SharePoint HttpContext.Current handling.  This should be fixed somewhere else.
                var _ = ex.Message;
                // Any ApplicationException here is swallowed and the file is silently left off the
                // page.
                return;    
            }
        }

        private void AddScript(Control header, Control control, bool aggregate, bool prepend)
        {
            // Finds the first script control in the header when prepending, otherwise the last, to
            // chain from.
            var currentScript = JallavikJsControl.Current(control, prepend);
            if (currentScript == null)
            {
                // The first script control is placed at the registration marker so scripts keep
                // their place relative to other head content.
                int markerIndex = JallavikRegistrationControl.GetMarkerIndex(header);
                // Aggregation needs both the caller's request and the instance setting.
                currentScript = JallavikJsControl.Create(Path, Minify, (aggregate && Aggregate));
                header.Controls.AddAt(markerIndex, currentScript);
            }
            else
            {
                if (prepend)
                {
                    currentScript.Prepend(Path, Minify, (aggregate && Aggregate));
                }
                else
                {
                    currentScript.Append(Path, Minify, (aggregate && Aggregate));
                }
            }
        }

        /// <summary>
        /// Adds a JavaScript 'src' attribute to the header.
        /// </summary>
        /// <param name="header">The header to which to add a JavaScript file.</param>
        private void AddScriptAjax(Control header, Control control, bool prepend)
        {  
            // Includes go through ScriptManager only during an async postback; otherwise a control
            // is created that is added to nothing.
            ScriptManager sm =  ScriptManager.GetCurrent(control.Page);
            if (sm != null && sm.IsInAsyncPostBack)
            {
                // Aggregation with URL's is InSecure - as it circumvents access checking.
                // must use .NET AJAX ScriptManager and the WebResource.ashx handlers (using standard HttpHandler access checking)                       
                    string pathToUse = Path;
                    // Plain .js paths with no query string are sent through the handler by escaped
                    // ID; other paths are used as given.
                    if (Path.EndsWith(".js") && !Path.Contains("?"))
                    {
                        pathToUse = ServiceFactory.CreateCmsContextService().WorkareaPath + "/js/jallavik-javascript.ashx?id=" + Uri.EscapeDataString(this.ID);                        
                    }                    

                    ScriptManager.RegisterClientScriptInclude(control.Page, typeof(Page), ID, pathToUse);
            }
            // In non-AJAX instances, this should rightfully register itself.   
            else
            {
                // Add it to the list of existing scripts
                JallavikJsControl.Create(Path).Url = Path;              
            }
        }

        #endregion

        #region Helper Methods
        /// <summary>
        /// Register single-line scripts that come from .ashx/dap sources.
        /// </summary>       
        /// <param name="control"></param>
        /// <param name="script"></param>
        public static void RegisterJavaScriptBlock(System.Web.UI.Control control, string script, bool onReady = true)
        {
            // Ready-wrapped blocks call Jallavik.ready, so the core package must be registered
            // first.
            if (onReady)
            {
                Packages.JallavikCoreJS.RegisterJS(control, true);
            }
            ScriptManager sm = ScriptManager.GetCurrent(control.Page);

            // Each block gets a unique ID, so many blocks on one page never collide in
            // ScriptManager.
            var controlToSwallowJsBlocks = (JallavikJsBlockControl.Create(RegisterUtilities.UniqueId(ScriptBlockID)));
            controlToSwallowJsBlocks.ChangeProtectiveComments(string.Empty, string.Empty); // force it to always wrap with a protective wrapper.  Those will be removed when not in an ajax environment
            controlToSwallowJsBlocks.IsJsBlock = true;
            controlToSwallowJsBlocks.JallavikReady = onReady;

            controlToSwallowJsBlocks.Code = script;

            // Async postback: the block becomes script text for ScriptManager and runs once the
            // client raises AfterJallavikReady.
            if (sm != null && sm.IsInAsyncPostBack)
            {
                controlToSwallowJsBlocks.IsJsBlockAjax = true;
                controlToSwallowJsBlocks.ChangeProtectiveComments(string.Empty, string.Empty); // force it to always wrap with a protective wrapper.  Those will be removed when not in an ajax environment

                StringBuilder stringBuilder = new StringBuilder();
                HtmlTextWriter writer = new HtmlTextWriter(new System.IO.StringWriter(stringBuilder));
                controlToSwallowJsBlocks.RenderControl(writer);

                ScriptManager.RegisterClientScriptBlock(control.Page, typeof(Page), controlToSwallowJsBlocks.ID, stringBuilder.ToString(), false);
            }
            else if (control.Page.IsCallback)
            {                
                try   // callback
                {    
                    // During a callback a read-only collection makes this step do nothing without
                    // any error.
                    if (!control.Controls.IsReadOnly)
                    {
                        controlToSwallowJsBlocks.IsJsBlockAjax = true;
                        controlToSwallowJsBlocks.ChangeProtectiveComments(string.Empty, string.Empty); // force it to always wrap with a protective wrapper.  Those will be removed when not in an ajax environment
                        control.Controls.Add(controlToSwallowJsBlocks);
                    }
                }
                catch(Exception ex)
                {
                    // If we shouldn't register, we are being careless with this exception                    
                    throw new InvalidOperationException(ex.Message);
                }
            }
            else  // all ajax
            {          
                try  // scriptblock
                { 
                    // A null control would already have failed at control.Page above, so this
                    // check only matters for the add step.
                    if (control != null)
                    {
                        controlToSwallowJsBlocks.IsJsBlockAjax = false;                    
                        control.Controls.Add(controlToSwallowJsBlocks);
                    }
                }
                catch (Exception ex)
                {
                    // If we shouldn't register, we are being careless with this exception 
                    string errorMessage;
                    if (control.Controls.IsReadOnly)
                    {
                        // The script text itself goes into the message where the format string
                        // expects an ID.
                        errorMessage = String.Format(JavaScriptInvalidOperationErrorMessage, control.GetType().ToString(), script) + Environment.NewLine + ex.Message;
                    }
                    else
                    {
                        errorMessage = ex.Message;
                    }
                    throw new InvalidOperationException(errorMessage);
                }
            }
        }
        #endregion

        /// <summary>
        /// Renders registered JavaScript controls to an html text writer. For example, you may need to 
        /// call this method from your own ICallbackEventHandler.GetCallbackResult() if you are handling
        /// the callback yourself and not using Html methods.
        /// </summary>
        public static void RenderRegisteredJs(System.Web.UI.Control control, HtmlTextWriter writer)
        {
            // Only direct children and callback containers are walked; script controls nested
            // deeper are not rendered.
            foreach (Control ctl in control.Controls)
            {
                if (ctl is JallavikJsControl)
                {
                    ctl.RenderControl(writer);
                }
                else if (ctl is AjaxCallbackContainer)
                {
                    // Recursively render controls in the callback container
                    RenderRegisteredJs(ctl, writer);
                }
            }

        }

        /// <summary>
        /// Creates an instance of the javascript class
        /// </summary>
        /// <param name="path">path to the .js file to be registered</param>
        /// <returns></returns>
        public static JavaScript Create(string path)
        {
            // Returns a JavaScript instance, not a JavaScriptResolver.
            var js = new JavaScript() { Path = path };
            return js;
        }
        
        /// <summary>
        /// Escapes a string for javascript
        /// </summary>
        /// <param name="unescapedString"></param>
        /// <returns></returns>
        public static string EscapeAndEncode(string unescapedString)
        {
            string escapedString = unescapedString;

            if (!string.IsNullOrEmpty(unescapedString))
            {
                // Backslashes must be doubled first, or the escapes added later would be doubled
                // as well.
                escapedString = escapedString.Replace("\\", "\\\\");
                // "&" is encoded before the other entities so their ampersands are not encoded
                // twice.
                escapedString = escapedString.Replace("&", "&amp;");
                escapedString = escapedString.Replace(">", "&gt;");
                escapedString = escapedString.Replace("<", "&lt;");
                escapedString = escapedString.Replace("\"", "&quot;");
                escapedString = escapedString.Replace("'", @"\'");
                // Only Environment.NewLine (CRLF on Windows) is replaced; a lone "\n" or "\r"
                // passes through unchanged.
                escapedString = escapedString.Replace(Environment.NewLine, @"\n");
            }

            return escapedString;
        }

        /// <summary>
        /// Escape a string that can be used as part of a single-quoted string literal
        /// </summary>
        /// <param name="s">string to escape</param>
        /// <returns>escaped string</returns>
        public static string Escape(string s)
        {
            // CSS identifier escaping
            // http://stackoverflow.com/questions/2786538/need-to-escape-a-special-character-in-a-jquery-selector-string

            if (string.IsNullOrEmpty(s)) { return ""; }

            // Backslash first for the same reason; "\r" is removed, so "a\r\nb" becomes "a\\nb".
            return s.Replace("\\", "\\\\")
                .Replace("\"", "\\\"")
                .Replace("'", "\\'")
                .Replace("\n", "\\n")
                .Replace("\r", "");
        }

        /// <summary>
        /// Escape a string that can be used as a regular expression pattern string, but that
        /// is not used in regular expression logic and instead as a string
        /// </summary>
        /// <param name="s">string to escape</param>
        /// <returns>escaped string</returns>
        public static string EscapeRegExp(string s)
        {
            // CSS identifier escaping
            // http://stackoverflow.com/questions/2786538/need-to-escape-a-special-character-in-a-jquery-selector-string
            // http://msdn.microsoft.com/en-us/library/1400241x(v=vs.110).aspx

            if (string.IsNullOrEmpty(s)) { return ""; }

            // Regex.Escape leaves "/", "=", ":" and quotes alone, so they are escaped here; quotes
            // become hex escapes so they are safe in both quote styles.
            s = Regex.Escape(s);
            return s.Replace("/", "\\/")
                .Replace("=", "\\=")
                .Replace(":", "\\:")
                .Replace("\"", "\\x22")
                .Replace("'", "\\x27");
        }
    }
}
