namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.IO;
    using System.Text;
    using System.Web;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;
    using Jallavik.Cms.Framework.UI.Registration;
    using Jallavik.Cms.Interfaces.Context;

    /// <summary>
    ///     Manages CSS resource registration.
    /// </summary>
    public class CssResolver : File
    {
        /// <summary>
        ///     Used to identify JavaScript markers in the registration.
        /// </summary>
        private const string _RegisteredJsMarker = "JallavikRegisteredJsMarker";

        /// <summary>
        /// Used to identify css markers in the registration.
        /// </summary>
        private const string _RegisteredCssMarker = "JallavikRegisteredCssMarker";

        /// <summary>
        /// Indicates whether to allow CSS registration in general.
        /// </summary>
        private static bool? allowRegister;

        /// <summary>
        ///     Indicates whether to allow CSS aggregation.
        /// </summary>
        private bool? aggregate;

        /// <summary>
        ///     Indicates whether to allow CSS minification.
        /// </summary>
        private bool? minify;
        
        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Framework.UI.CssResolver"/> class.
        /// </summary>
        public CssResolver()
            : this(string.Empty)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Framework.UI.CssResolver"/> class.
        /// </summary>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        public CssResolver(string media)
            : this(BrowserTarget.All, media)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Framework.UI.CssResolver"/> class.
        /// </summary>
        /// <param name="browserTarget">The browser for the registered resource.</param>
        public CssResolver(BrowserTarget browserTarget)
            : this(browserTarget, string.Empty)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="Jallavik.Cms.Framework.UI.CssResolver"/> class.
        /// </summary>
        /// <param name="browserTarget">The browser for the registered resource.</param>
        /// <param name="media">The media to which to register the resource. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        public CssResolver(BrowserTarget browserTarget, string media)
        {
            this.Media = media;
            this.BrowserTarget = browserTarget;
            // The context service is created once per instance and cached in a field.
            this.cmsContextService = ServiceFactory.CreateCmsContextService();
        }

        /// <summary>
        /// Provides a cached <see cref="Jallavik.Cms.Interfaces.Context.ICmsContextService"/> instance.
        /// </summary>
        private Jallavik.Cms.Interfaces.Context.ICmsContextService cmsContextService;

        /// <summary>
        /// Gets the UI path on the server, e.g, /Workarea.
        /// </summary>
        public static string UIPath
        {
            get { return ServiceFactory.CreateCmsContextService().UIPath; }
        }

        /// <summary>
        ///     Gets the CSS handler location on the server.
        /// </summary>
        public static string HandlerPath
        {
            get
            {
                // The resource id is appended directly after "id=", so a path is formed as UIPath
                // plus this string plus the id.
                return Css.UIPath + "/css/jallavik.stylesheet.ashx?id=";
            }
        }

        /// <summary>
        /// Gets or sets the media specification for the resource. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a>
        /// </summary>
        public string Media
        {
            get
            {
                return this.mediaAttribute;
            }
            set
            {
                this.mediaAttribute = value;
            }
        }

        /// <summary>
        /// Gets or sets a <see cref="BrowserTarget"/> indicating the target browser for this registration.
        /// </summary>
        public BrowserTarget BrowserTarget { get; set; }
        private static IUiConfigurationService ConfigurationService
        {
            get
            {
                // The configuration service is stored in the cache service under a fixed key, so
                // every registration shares one instance until the entry is evicted.
                ICacheService cacheService = ServiceFactory.CreateCacheService();
                string cachekey = "urn:Jallavik:Registration:Css:ConfigurationService";
                IUiConfigurationService service = cacheService.Get<IUiConfigurationService>(cachekey);
                if (service == null)
                {
                    service = ServiceFactory.CreateUiConfigurationService();
                    cacheService.Set<IUiConfigurationService>(cachekey, service);
                }

                return service;
            }
        }
        /// <summary>
        ///     Gets the option to allow CSS registration.
        /// </summary>
        private static bool AllowRegister
        {
            get
            {
                if (allowRegister.HasValue == false)
                {
                    // Read once per AppDomain and held in a static field, so a later change to the
                    // configuration is not seen until the application restarts.
                    allowRegister = Css.ConfigurationService.AllowCssRegistration;
                }

                return allowRegister.Value;
            }
        }

        /// <summary>
        ///     Gets or sets whether to aggregate CSS.
        /// </summary>
        public bool Aggregate
        {
            get
            {
                if (this.aggregate.HasValue == false)
                {
                    // When unset, the value comes from configuration on first read and is then
                    // kept per instance; the setter overrides it.
                    this.aggregate = Css.ConfigurationService.AllowCssAggregation;
                }

                return this.aggregate.Value;
            }

            set
            {
                this.aggregate = value;
            }
        }

        /// <summary>
        ///     Gets or sets whether to minify CSS.
        /// </summary>
        public bool Minify
        {
            get
            {
                if (this.minify.HasValue == false)
                {
                    this.minify = Css.ConfigurationService.AllowCssMinification;
                }

                return this.minify.Value;
            }

            set
            {
                this.minify = value;
            }
        }

        /// <summary>
        /// Gets the default for CSS media registrations.
        /// </summary>
        public static string MediaDefault 
        { 
            get
            {
                // A null or empty configured default is fetched again on every read, because an
                // empty result is never treated as cached.
                if (string.IsNullOrEmpty(mediaDefault))
                {
                    mediaDefault = ServiceFactory.CreateUiConfigurationService().AggregatedCssMediaAttribute;
                }

                return mediaDefault;
            }
        }

        /// <summary>
        /// Registers a CSS resource.    
        /// </summary>
        /// <param name="control">The control to which to register the resource.</param>
        /// <param name="path">The path to the CSS resource file.</param>
        /// <param name="browserTarget">The target for the resource.</param>
        /// <param name="aggregate">Whether to aggregate (i.e., combine scripts).</param>
        /// <param name="media">The media specification to use for the registered resource.</param>
        public static void Register(
            Control control, 
            string path, 
            BrowserTarget browserTarget = BrowserTarget.All, 
            bool aggregate = true,
            string media = "")
        {
            try
            {
                Css.Create(path, browserTarget, media).Register(control, aggregate);
            }
            catch (RegistrationException ex)
            {
                // Error-level exceptions are rethrown to the caller; warnings are only logged.
                if (ex.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Css.Log(ex);
                }
            }
        }

        /// <summary>
        /// Registers the file in the page header. This operation aggregates and does not prepend.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        public override void Register(System.Web.UI.Control control)
        {
            try
            {
                this.Register(control, true, false);
            }
            catch (RegistrationException ex)
            {
                if (ex.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Css.Log(ex);
                }
            }
        }

        /// <summary>
        ///     Registers the file with a control, specifying whether to aggregate.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        /// <param name="aggregate">Specifies whether to aggregate the file.</param>
        public override void Register(Control control, bool aggregate = true)
        {
            try
            {
                this.Register(control, aggregate, false);
            }
            catch (RegistrationException ex)
            {
                if (ex.LogLevel == RegistrationException.Level.Error)
                {
                    throw;
                }
                else
                {
                    Css.Log(ex);
                }
            }
        }

        /// <summary>
        /// Logs an exception.
        /// </summary>
        /// <param name="exception">The exception to log.</param>
        public static void Log(RegistrationException exception)
        {
            ILogService service = RegistrationFactory.CreateLogService();
            // Levels other than Error and Warning are not logged.
            switch (exception.LogLevel) 
            {
                case RegistrationException.Level.Error:
                    service.WriteError(exception.Message);
                    break;

                case RegistrationException.Level.Warning:
                    service.WriteWarning(exception.Message);
                    break;
            }
        }

        /// <summary>
        ///     Registers the file with a control, specifying whether to aggregate or prepend.
        /// </summary>
        /// <param name="control">The control with which to register the file.</param>
        /// <param name="aggregate">Specifies whether to aggregate the file.</param>
        /// <param name="prepend">Whether to prepend the file to the header.</param>
        internal override void Register(Control control, bool aggregate, bool prepend)
        {
            ////If the http current validation is null do not register.
            if (HttpContext.Current == null)
            {
                return;
            }

            // The registration is dropped when configuration disables it, before any path
            // validation runs.
            if (!Css.AllowRegister)
            {
                return;
            }

            ////If the registration is not for this device, do not register.
            if (!RegisterUtilities.IsBrowserTarget(this.BrowserTarget))
            {
                return;
            }

            // Validates and gets the page head before the id and path are resolved, so failures
            // here happen before any caching.
            Control header = RegisterUtilities.ValidatePageHead(control);

            // The id is derived from the original path before it is expanded to a full path.
            this.ID = RegisterUtilities.GetId(this.Path);

            var exists = true;

            ICmsContextService service = ServiceFactory.CreateCmsContextService();
            // Non-cacheable paths skip the existence check and are never aggregated or minified;
            // exists stays true for them.
            if (RegisterUtilities.IsCacheable(this.Path, service))
            {
                this.Path = RegisterUtilities.GetFullPath(this.Path);
                bool? cacheSaysExists = null;
                // The cached existence result is keyed by id, so a file added or removed later is
                // not noticed until the cache entry expires.
                var existscachekey = RegisterUtilities.GetFileExistsCacheKey(this.ID).AbsoluteUri;
                ICacheService cacheService = ServiceFactory.CreateCacheService();
                cacheSaysExists = cacheService.Get<bool?>(existscachekey);
                if (cacheSaysExists.HasValue==false)
                {
                    string fullPath = service.MapPath(this.Path);
                    cacheSaysExists = System.IO.File.Exists(fullPath);
                    cacheService.Set<bool?>(existscachekey, cacheSaysExists);
                }

                exists = cacheSaysExists.Value;
            }
            else
            {
                this.Aggregate = false;
                this.Minify = false;
            }

            if (exists == false)
            {
                // A missing cacheable file is thrown at Error level, so the resolver's public
                // Register methods rethrow it.
                throw new RegistrationException(RegisterUtilities.GetInvalidPathErrorMessage(this.ID, this.Path, control), RegistrationException.Level.Error);
            }

            RegisterUtilities.ValidatePath(control, this.ID, this.Path, RegisterUtilities.ComponentType.Css);

            ////Don't register twice.
            if (!RegisterUtilities.IsRegistered(control, this.ID, this.Path))
            {
                this.RegisterFile(header, control, aggregate, prepend);
            }
        }

        /// <summary>
        ///     Registers a CSS file.
        /// </summary>
        /// <param name="header">The header.</param>
        /// <param name="control">The control.</param>
        /// <param name="aggregate">Whether to aggregate.</param>
        /// <param name="prepend">Whether to prepend.</param>
        private void RegisterFile(Control header, Control control, bool aggregate, bool prepend)
        {
            // Full requests add link controls to the header; asynchronous postbacks emit script
            // that creates the link on the client.
            if (!RegisterUtilities.IsAjax(header))
            {
                // Header controls that can no longer be changed cause the registration to be
                // skipped silently.
                if (header.Controls.IsReadOnly)
                {
                    return;
                }

                var hasAtKeyword = false;
                var wantsAggregation = aggregate && this.Aggregate;

                if (wantsAggregation)
                {
                    ////CacheCss inits the RegistrationItem object with contents and sets HasAtKeyword
                    JallavikCssControl.CacheCss(control, this.ID, this.Minify);
                    ////Get the RegistrationItem
                    RegistrationItem item = RegisterUtilities.GetRegistrationItem(this.ID);
                    // CacheCss is expected to have stored the item; a null item here throws.
                    hasAtKeyword = item.HasAtKeyword;
                }
                ////If the css has an @ keyword, it must go first. so get out.
                ////else if it has no specific media query or it's the default media query it can be combined
                if (wantsAggregation && !hasAtKeyword)
                {
                    // Stylesheets with an @ keyword are never combined. Others are combined only
                    // when their media is empty or equals the default media.
                    wantsAggregation = (string.IsNullOrEmpty(this.Media) || this.Media == CssResolver.MediaDefault);
                }

                this.AddStyleSheet(header, control, wantsAggregation, prepend);
            }
            else
            {
                try
                {
                    // This returns early only when Page is null and no ScriptManager is found for
                    // it.
                    if (control.Page == null && ScriptManager.GetCurrent(control.Page) == null)
                    {
                        return;
                    }

                    if ((aggregate && this.Aggregate) || this.Minify)
                    {
                        ////CacheCss inits the RegistrationItem object with contents
                        JallavikCssControl.CacheCss(control, this.ID, this.Minify);
                    }

                    // Minified cacheable files are served through the stylesheet handler by id;
                    // otherwise the full file path is used.
                    string path = (RegisterUtilities.IsCacheable(this.Path) && this.Minify) ? Css.HandlerPath + this.ID : RegisterUtilities.GetFullPath(this.Path);

                    StringBuilder callbackBlock = new StringBuilder();
                    // The id, path and media are placed into script strings without escaping, so
                    // quotes in them would break the emitted script.
                    callbackBlock.AppendLine("Jallavik.ClientManager.add({\"id\":\"" + this.ID + "\", \"path\":\"" + path + "\", \"mode\":\"css-ajax\"});");
                    callbackBlock.AppendLine("var h = document.getElementsByTagName(\"head\")[0];");
                    callbackBlock.AppendLine("if(h!==null){");
                    callbackBlock.AppendLine(" var c=document.createElement('link');");
                    if (string.IsNullOrEmpty(this.Media) == false)
                    {
                        callbackBlock.AppendLine(" c.media='" + this.Media + "';");
                    }

                    callbackBlock.AppendLine(" c.rel='stylesheet';");
                    callbackBlock.AppendLine(" c.href='" + path + "';");
                    callbackBlock.AppendLine(" h.appendChild(c);");
                    callbackBlock.AppendLine("}");

                    JavaScriptResolver.RegisterJavaScriptBlock(control, callbackBlock.ToString(), false);
                }
                catch (ApplicationException ex)
                {
                    string error = ex.Message;
                }
            }
        }

        /// <summary>
        /// Register an external CSS file.
        /// </summary>
        /// <param name="header"></param>
        /// <param name="control"></param>
        /// <param name="aggregate"></param>
        /// <param name="prepend"></param>
        private void AddStyleSheet(Control header, Control control, bool aggregate, bool prepend)
        {
            // The existing CSS control is searched from the start of the header when prepending,
            // and from the end otherwise.
            JallavikCssControl pluginMarker = JallavikCssControl.Current(control, prepend);

            if (pluginMarker == null)
            {
                ////JallavikCssControl.CacheCss() can get CSS only from handler which is not registered at this time.
                ////It won't matter if it's prepended.
                int markerIndex = JallavikRegistrationControl.GetMarkerIndex(header);
                // This is the first stylesheet for the header, so it is placed at the marker
                // index.
                pluginMarker = JallavikCssControl.Create(this.Path, this.Media, this.Minify, aggregate);
                header.Controls.AddAt(markerIndex, pluginMarker);
            }
            else if (prepend)
            {
                pluginMarker.Prepend(this.Path, this.Media, this.Minify, aggregate);
            }
            else
            {
                pluginMarker.Append(this.Path, this.Media, this.Minify, aggregate);
            }
        }

        /// <summary>
        /// Creates a CSS resource registration.
        /// </summary>
        /// <param name="path">A valid path to the CSS resource.</param>
        /// <param name="browserTarget">The target browser for the resource.</param>
        /// <param name="media">Media media against to CSS registrations. This should be one of the standard
        /// CSS media attributes, or a valid media query as specified in <a href="http://www.w3.org/TR/css3-mediaqueries/">CSS 3 Media Queries</a></param>
        /// <returns>An instance of the CSS resource object.</returns>
        public static Css Create(string path, BrowserTarget browserTarget = BrowserTarget.All, string media = "")
        {
            return new Css() {
                Path = path,
                BrowserTarget = browserTarget,
                Media = string.IsNullOrEmpty(media) ? MediaDefault : media
            };
        }

        /// <summary>
        ///     Defines a threadlock.
        /// </summary>
        private static readonly object threadlock = new object();

        /// <summary>
        /// A shared instance whose Register does nothing, usable as a placeholder registration.
        /// </summary>
        public static readonly Css Empty = new EmptyCss();
        private static string mediaDefault;
        private string mediaAttribute;
    }
}
