/*
 * Tracks which script and stylesheet files a request has registered, keeps one RegistrationItem
 * per id in the application cache, records each id-to-path pair through the registration service,
 * and builds the error messages, ids and cache keys that the registration controls use.
 * IsRegistered(Control, id, fullPath) is the central path. ValidateHandler resets the per-request
 * key set when the handler changes, and a new lower-cased id is added to that set. If no item is
 * cached for the id, one is stored and its path is saved. Finally the control's ClientManager
 * decides the answer. RebuildRegistration runs the other way: it reads a path back by id and
 * re-caches the file contents through the CSS or JavaScript control. Cache keys are urn URIs built
 * from the application name read from the "ek_appName" app setting, and the check-then-set cache
 * steps lock on JavaScriptResolver.threadlock.
 */
using System.Runtime.CompilerServices;
namespace Jallavik.Cms.Framework.UI
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.IO;
    using Jallavik.Cms.Framework.UI.Registration;
    using Jallavik.Cms.Interfaces.Context;
    using System.Linq;
    using System.Reflection;
    using System.Text;
    using System.Text.RegularExpressions;
    using System.Web;
    using System.Web.Caching;
    using System.Web.UI;
    using System.Web.UI.HtmlControls;

    using Jallavik.Cms.Contracts;
    using Jallavik.Cms.Framework.UI.Registration.Css;
    using System.Web.Configuration;

    /// <summary>
    /// Utility class for registering
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    public static class RegisterUtilities
    {
        /// <summary>
        /// Guards only the lazy read of the application name; the cache-related methods lock on
        /// JavaScriptResolver.threadlock instead.
        /// </summary>
        private static readonly object threadlock = new object();
        /// <summary>
        /// One instance for the whole application keeps successive UniqueId calls on a single
        /// sequence, rather than new instances that could share a time-based seed.
        /// </summary>
        private static Random random = new Random();
        private static double cacheTimeout;
        /// <summary>
        /// Filled lazily by ApplicationName; null or empty means the setting has not been read yet.
        /// </summary>
        private static string applicationName;

        /// <summary>
        /// Forms the middle segment of every cache key URI built here, so applications sharing a
        /// cache store keep separate entries.
        /// </summary>
        private static string ApplicationName
        {
            get
            {
                // Once filled, the value can't be empty because of the fallback below, so later
                // calls skip the lock.
                if (string.IsNullOrEmpty(applicationName))
                {
                    // thread lock to protect the local store from overwriting 
                    // and helps to stop multiple calls to the configuration service.
                    lock (threadlock)
                    {
                        applicationName = WebConfigurationManager.AppSettings["ek_appName"];
                        applicationName = (!string.IsNullOrEmpty(applicationName)) ? applicationName : "Application";
                    }
                }
                return applicationName;
            }
        } 

        /// <summary>
        /// Gets the duplicate key error message
        /// </summary>
        /// <param name="id"></param>
        /// <param name="fullPath"></param>
        /// <param name="header"></param>
        /// <returns></returns>
        public static string GetDuplicateKeyErrorMessage(string id, string fullPath, Control header)
        {
            // The message describes the item already cached under this id; when no such item
            // exists the builder stays empty and an empty string is returned.
            var item = RegisterUtilities.GetRegistrationItem(id);
            var message = new StringBuilder();
            if (item != null)
            {
                message.Append("Duplicate Key Error: You may not use the same key to register more than one file."
                    + Environment.NewLine + Environment.NewLine);

                // Default name used when the control has no naming container.
                var parentType = "Regsitration Handler";
                if (header != null && header.NamingContainer != null)
                {
                    parentType = header.NamingContainer.GetType().Name;
                }
                // The first part names the control now registering: its ID, its type name and the
                // type of its naming container.
                message.Append("Control ID '" 
                    + header.ID 
                    + "', of type '" + header.GetType().Name + ",' in NamingContainer '" 
                    + parentType + "'");
                message.Append(" attempted to register a file at path \"" + fullPath + "\"");
                message.Append(" using key '" + id + "'.  ");
                
                // The second part names the earlier registrant from the fields IsRegistered stored
                // on the cached item when it first saw this id.
                message.Append("This key has already been used to register a file at path \"");
                message.Append(item.Path);
                message.Append("\", by control ID '" 
                    + item.RegisteredById + ",' of type '" 
                    + item.RegisteredByType + "', in NamingContainer '" 
                    + item.RegisteredByNamingContainer + ".'" 
                    + Environment.NewLine + Environment.NewLine);
            }
            return message.ToString();

        }

        /// <summary>
        /// Gets the invalid path error message
        /// </summary>
        /// <param name="id"></param>
        /// <param name="fullPath"></param>
        /// <param name="control"></param>
        /// <returns></returns>
        public static string GetInvalidPathErrorMessage(string id, string fullPath, Control control)
        {
            // Same layout as the duplicate key message, but it is produced whether or not an item
            // is cached, and it ends by saying that no file exists at fullPath.
            var message = new StringBuilder();
           
                message.Append("Invalid Path Error: ");

                var parentType = "Regsitration Handler";
                
                if (control != null && control.NamingContainer != null)
                { 
                    parentType = control.NamingContainer.GetType().Name;
                }
                message.Append("Control ID '" 
                    + control.ID 
                    + "', of type '" + control.GetType().Name + ",' in NamingContainer '" 
                    + parentType + "'");
                message.Append(" attempted to register a file at path \"" + fullPath + "\"");
                message.Append(" using key '" + id + "'.  ");
                message.Append("A file does not exist at this path.");

            return message.ToString();

        }

        /// <summary>
        /// Gets the compression error message.
        /// </summary>
        /// <param name="control">The control.</param>
        /// <param name="item">The item.</param>
        /// <param name="exceptionMessage">The exception message.</param>
        /// <returns></returns>
        public static string GetCompressionErrorMessage(Control control, RegistrationItem item, string exceptionMessage)
        {
            var message = new StringBuilder();
            message.Append("Compression Error: ");

            var parentType = "Regsitration Handler";

            if (control != null)
            {
                // A CacheControlProxy carries the registrant's type and naming container as
                // strings copied from a cached RegistrationItem, so those strings replace the
                // names read by reflection.
                if (control.NamingContainer != null || control as CacheControlProxy != null)
                {
                    if (control as CacheControlProxy != null)
                    {
                        parentType = ((CacheControlProxy)control).NamingContainerProxy;
                    }
                    else
                    {
                        parentType = control.NamingContainer.GetType().Name;
                    }
                }
            }
            var type = control.GetType().Name;
            if (control as CacheControlProxy != null)
            {
                type = ((CacheControlProxy)control).TypeProxy;
            }


            message.Append("Control ID '"
                + control.ID
                + "', of type '" + type + ",' in NamingContainer '"
                + parentType + "'");
            message.Append(" attempted to register and compress a file at path \"" + item.Path + "\"");
            message.Append(" using key '" + item.ID + "'.  The compression failed.  The uncompressed version will be used instead." + Environment.NewLine);
            
            // The caller's exception text follows on its own line after the summary.
            message.Append(exceptionMessage);

            return message.ToString();
        }

        /// <summary>
        /// Gets the Registration Item unique Id
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        internal static string GetId(string path)
        {
            // Ids are the string form of the resolved full path's hash code, so paths that resolve
            // to the same URL share one id. For example, "/js/a.js" requested from any page
            // resolves to "/js/a.js" and hashes the same each time.
            return RegisterUtilities.GetFullPath(path).GetHashCode().ToString();
        }

        /// <summary>
        /// Determins if the Control's Page is Processing an async postback
        /// </summary>
        /// <param name="control"></param>
        /// <returns></returns>
        public static bool IsAjax(Control control)
        {
            // True for an UpdatePanel async postback, a client callback, or a request that carries
            // the raw async header or form marker.
            ScriptManager manager = ScriptManager.GetCurrent(control.Page);
            if ((
                (manager != null && manager.IsInAsyncPostBack) ||
                control.Page.IsCallback ||
                IsAsyncPostBackRequest(System.Web.HttpContext.Current.Request)))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Determins if the URL Request is an async post-back
        /// </summary>
        /// <param name="request"></param>
        /// <returns></returns>
        static bool IsAsyncPostBackRequest(HttpRequest request)
        {
            // The header may hold several comma-separated switches, and any one equal to
            // "Delta=true" after trimming counts; for example "Delta=true, x" matches.
            string[] values = request.Headers.GetValues("X-MicrosoftAjax");
            if (values != null)
            {
                for (int i = 0; i < values.Length; i++)
                {
                    string[] switchs = values[i].Split(',');
                    foreach (string s in switchs)
                    {
                        if (s.Trim() == "Delta=true")
                        {
                            return true;
                        }
                    }
                }
            }
            // Falls back to the __ASYNCPOST form field, which must read "true" after trimming.
            string asyncPost = request.Form["__ASYNCPOST"];
            if (!string.IsNullOrEmpty(asyncPost) && (asyncPost.Trim() == "true"))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Checks the cache to see if a script block has been added already.
        /// </summary>
        /// <param name="script"></param>
        /// <returns></returns>
        public static bool IsRegistered(string script)
        {
            // Request-scoped check for inline script blocks. The first call with a given text in a
            // request marks it and returns false, and later calls in the same request return true.
            // Two texts count as one block when their hash codes match.
            bool isRegistered = true;
            var cacheKey = GetIdCacheKey(script.GetHashCode().ToString());

            var cacheService = ServiceFactory.CreateCacheService();
            if (String.IsNullOrEmpty(cacheService.Get<String>(cacheKey.AbsoluteUri)))
            {
                isRegistered = false;
                cacheService.Remove(cacheKey.AbsoluteUri, CacheLifetime.Request);
                cacheService.Set<String>(cacheKey.AbsoluteUri, "true", CacheLifetime.Request);
            }


            return isRegistered;
        }

        /// <summary>
        /// Stores a hashtable of Id/paths in a Request variable to
        /// have a record of files needed to write to the browser.
        /// </summary>
        /// <param name="control"></param>
        /// <param name="id"></param>
        /// <param name="fullPath"></param>
        /// <returns></returns> 
        public static bool IsRegistered(Control control, string id, string fullPath)
        {
            bool isRegistered = true;
            // The request key set and the cache use the lower-cased id, so "Main" and "main" are
            // one registration; the ClientManager below still receives id as passed.
            var idLower = id.ToLower();

            // ValidateHandler is called for its effect of resetting the key set and the client
            // manager keys when the handler has changed; the set is then read back.
            var itemKeys = ValidateHandler(control);
            itemKeys = RegisterUtilities.GetRequestedItemKeys();

            // Only the first registration of an id in this request enters here. The updated set is
            // written back because GetRequestedItemKeys returns an unstored new object when
            // HttpContext.Items has none.
            if (!itemKeys.Keys.Contains(idLower))
            {
                {
                    isRegistered = false;
                    itemKeys.Keys.Add(idLower);
                    RegisterUtilities.SetRequestedItems(itemKeys);
                }

                // Going to make the registered item reflect the current
                // state of its path
                if (GetRegistrationItem(idLower) == null)
                {
                    // Checked again under the shared lock so two requests can't both create and
                    // save an item for the same id.
                    lock (JavaScriptResolver.threadlock)
                    {
                        if (GetRegistrationItem(idLower) == null)
                        {
                            var item = new RegistrationItem
                            {
                                ID = idLower,
                                Path = fullPath,
                                RegisteredByType = control.GetType().Name
                            };

                            // The control's own type name stands in when it has no naming
                            // container.
                            var namingContainerName = control.GetType().Name;
                            if (control.NamingContainer != null)
                            {
                                namingContainerName = control.NamingContainer.GetType().Name;
                            }

                            item.RegisteredByNamingContainer = namingContainerName;
                            item.RegisteredById = control.ID;

                            // SetRegistrationItem caches only static, cacheable paths, while
                            // SavePathToDB records every id and path so RebuildRegistration can
                            // find the path later.
                            SetRegistrationItem(item);
                            SavePathToDB(idLower, fullPath);
                        }
                    }
                }
            }

            // A first-time id is then checked against the control's ClientManager: if the id is
            // already there it counts as registered, and otherwise it is added and false is
            // returned. Example: the first call with "Main" returns false, and a second call in
            // the same request finds "main" in the key set and returns true.
            if (!isRegistered)
            {
                var manager = ClientManager.GetInstance(control);
                if (manager == null)
                {
                    isRegistered = false;
                }
                else if (manager.Keys.Contains(id))
                {
                    isRegistered = true;
                }
                else
                {
                    manager.Add(id);
                }
            }
            return isRegistered;
        }

        /// <summary>
        /// Compares the handler recorded in the key set with the current handler's ToString. For
        /// handlers that keep Object.ToString this compares type names. On a mismatch it stores an
        /// empty set tagged with the new handler and clears the client manager keys, so files
        /// register again.
        /// </summary>
        internal static RegistrationItemKeys ValidateHandler(Control control)
        {
            var items = GetRequestedItemKeys();
            

            if (items.Handler != (HttpContext.Current.CurrentHandler.ToString()))
            {
                items = new RegistrationItemKeys();
                items.Handler = (HttpContext.Current.CurrentHandler.ToString());
                SetRequestedItems(items);
                ClientManager.GetInstance(control).Keys.Clear();
            }

            return items;
        }
        /// <summary>
        /// Restores a registration from the stored id-to-path pair alone. The item is re-cached,
        /// then the contents are read and cached through the CSS or JavaScript control, with
        /// minification taken from the UI configuration. When no path is stored, an empty
        /// RegistrationItem with no ID or Path is returned.
        /// </summary>
        public static RegistrationItem RebuildRegistration(Control handler,
            string id, 
            MinificationFormat minification)
        {
            var lowerId = id.ToLower();
            var path = RegisterUtilities.GetPathFromDB(lowerId);
            
            var item = new RegistrationItem();

            if (!string.IsNullOrEmpty(path))
            {
                item.ID = lowerId;
                item.Path = path;
                RegisterUtilities.SetRegistrationItem(item);

                bool minify = false;

                var configSvc = ServiceFactory.CreateUiConfigurationService();
                
                // Any other format leaves Contents unset while ID, Path and ReadDateTime are still
                // filled.
                switch (minification)
	            {
                    case MinificationFormat.Css:
                        minify = configSvc.AllowCssMinification;
                        item.Contents = JallavikCssControl.CacheCss(handler, lowerId, minify);
                        break;
                    case MinificationFormat.Js:
                        minify = configSvc.AllowJavaScriptMinification;
                        item.Contents = JallavikJsControl.CacheJs(handler, lowerId, minify);
                        break;
                    default:
                        break;
	            }
                item.ReadDateTime = DateTime.UtcNow;
            }
            return item;
        }

        /// <summary>
        /// Marks an id for the current request under the same GetIdCacheKey URI that the
        /// registration item cache uses, with a request lifetime.
        /// </summary>
        public static void CacheId(string id)
        {
            CacheString(RegisterUtilities.GetIdCacheKey(id),"true",RegisterUtilities.CacheScope.Request);
        }

        public static bool IsCacheable(string path)
        {
            return IsCacheable(path, null);
        }

        /// <summary>
        /// A path is cacheable only in a valid CMS context, with no query string, not starting with
        /// "http", and with an extension exactly ".js" or ".css". The extension test is
        /// case-sensitive while the other two are not. Examples: "/js/a.js" gives true,
        /// "/js/a.js?v=2" gives false, and "/js/a.JS" gives false.
        /// </summary>
        public static bool IsCacheable(string path, ICmsContextService ServiceReference)
        {
            bool isCacheable = false;
            bool hasQuery = path.ToLower().Contains("?");
            bool hasProtocol = path.ToLower().StartsWith("http");
            var extension = Path.GetExtension(path);
            bool hasCacheableExtension = extension.Equals(".js") || extension.Equals(".css");

            // A null service is replaced by a new one from ServiceFactory, so callers may pass one
            // they already hold or none.
            if(ServiceReference == null)
            {
                ServiceReference = ServiceFactory.CreateCmsContextService();
            }
            
            if (ServiceReference.IsContextValid)
            {
                isCacheable = (!hasQuery && !hasProtocol && hasCacheableExtension);
            }
            return isCacheable;
        }

        /// <summary>
        /// All keys share the form urn:Jallavik:&lt;application name&gt;:...; with no ek_appName
        /// setting this key is urn:Jallavik:Application:Register:AllowMinification.
        /// </summary>
        public static Uri GetAllowJSMinificationCacheKey()
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":Register:AllowMinification");

            return cacheKey;
        }

        /// <summary>
        /// Builds a key distinct from GetAllowJSMinificationCacheKey, so values stored under these
        /// three keys keep separate entries.
        /// </summary>
        public static Uri GetAllowJSAggregationCacheKey()
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":Register:AllowAggregation");

            return cacheKey;
        }

        public static Uri GetAllowJSRegistrationCacheKey()
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":Register:AllowRegistration");

            return cacheKey;
        }

        /// <summary>
        /// Lower-cases the id so file-exists lookups ignore case.
        /// </summary>
        public static Uri GetFileExistsCacheKey(string id)
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":Register:FileExists:" + id.ToLower());

            return cacheKey;
        }

        /// <summary>
        /// Lower-cased, so GetIdCacheKey("Main") and GetIdCacheKey("main") address one entry;
        /// IsRegistered(string) passes a hash code, giving keys such as
        /// urn:Jallavik:Application:Register:-12345.
        /// </summary>
        public static Uri GetIdCacheKey(string id)
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":Register:" + id.ToLower());
            return cacheKey;
        }

        /// <summary>
        /// GetRequestedItemKeys and SetRequestedItems keep the per-request RegistrationItemKeys in
        /// HttpContext.Items under this key.
        /// </summary>
        public static Uri GetRequestedItemsCacheKey()
        {
            var cacheKey = new Uri("urn:Jallavik:" + ApplicationName + ":RegistrationItemKeys");
            return cacheKey;
        }

        /// <summary>
        /// Request scope looks in HttpContext.Items, and runtime scope looks in HttpRuntime.Cache
        /// under the shared resolver lock; any other enum value returns false.
        /// </summary>
        public static bool IsCached(Uri cachekey, CacheScope cacheScope)
        {
            var cached = false;
            switch (cacheScope)
            {
                case CacheScope.Request:
                    if (System.Web.HttpContext.Current.Items[cachekey.AbsoluteUri] != null)
                    {
                        cached = true;
                    }
                    break;

                case CacheScope.Runtime:
                    lock (JavaScriptResolver.threadlock)
                    {
                        if (System.Web.HttpRuntime.Cache[cachekey.AbsoluteUri] != null)
                        {
                            cached = true;
                        }
                    }
                    break;

                default:
                    break;
            }
            return cached;
        }

        public static void CacheString(Uri cacheKey, string cacheString, Uri cacheDependency)
        {
            var cmsCxtSvc = ServiceFactory.CreateCmsContextService();
            var cfgSvc = ServiceFactory.CreateUiConfigurationService();

            // for now, not implementing a cachedependency on file system paths, 
            // it's more trouble than we can handle at the moment, but this service
            // does expose a public injectable dependency, so tech savvy people can
            // extend
            if (!(cacheDependency == null))
            {
                var cacheDependencyPath = new System.Web.Caching.CacheDependency(
                    cmsCxtSvc.UrlDecode(cacheDependency.LocalPath), DateTime.UtcNow);
            }

            // The value is written under the key's AbsoluteUri with the cache service's default
            // lifetime.
            var cacheService = ServiceFactory.CreateCacheService();
            cacheService.Set<string>(cacheKey.AbsoluteUri, cacheString);
        }

        /// <summary>
        /// Request scope writes with a request lifetime, Runtime scope goes through the overload
        /// above with no dependency, and other values store nothing.
        /// </summary>
        public static void CacheString(Uri cacheKey, string cacheString, RegisterUtilities.CacheScope cacheScope)
        {
            switch (cacheScope)
            {
                case CacheScope.Request:
                    var cmsCntSvc = ServiceFactory.CreateCmsContextService();
                    var cacheService = ServiceFactory.CreateCacheService();
                    cacheService.Set<string>(cacheKey.AbsoluteUri, cacheString, CacheLifetime.Request);
                    break;

                case CacheScope.Runtime:
                    CacheString(cacheKey, cacheString, (Uri)null);
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// Stored pairs let RebuildRegistration recover a path after the cached RegistrationItem is
        /// gone.
        /// </summary>
        public static void SavePathToDB(string id, string path)
        {
            ServiceFactory.CreateRegistrationService().Add(id, path);
        }

        /// <summary>
        /// RebuildRegistration treats a null or empty result as no stored path.
        /// </summary>
        public static string GetPathFromDB(string id)
        {
            return ServiceFactory.CreateRegistrationService().GetItem(id);
        }

        /// <summary>
        /// Returns the stored per-request set, or a fresh one tagged with the current handler. The
        /// fresh set is not stored, so callers that change it must pass it to SetRequestedItems.
        /// </summary>
        internal static RegistrationItemKeys GetRequestedItemKeys()
        {
            Uri cacheKey = RegisterUtilities.GetRequestedItemsCacheKey();
            var items = HttpContext.Current.Items[cacheKey.AbsoluteUri] as RegistrationItemKeys;

            if (items == null)
            {
                items = new RegistrationItemKeys();
                items.Handler = HttpContext.Current.Handler.ToString();
            }
            return items;

        }

        internal static void SetRequestedItems(RegistrationItemKeys items)
        {
            Uri uri = RegisterUtilities.GetRequestedItemsCacheKey();

            // Remove comes before Add because Add on HttpContext.Items throws when the key already
            // exists.
            HttpContext.Current.Items.Remove(uri.AbsoluteUri);
            HttpContext.Current.Items.Add(uri.AbsoluteUri, items);
        }

        /// <summary>
        /// Returns null without reading the cache when the CMS context is not valid; otherwise
        /// returns the application-lifetime entry under GetIdCacheKey(id), which may also be null.
        /// </summary>
        public static RegistrationItem GetRegistrationItem(string id)
        {
            RegistrationItem item = null;
            var idKey = RegisterUtilities.GetIdCacheKey(id);
            var cmsContextSvc = ServiceFactory.CreateCmsContextService();

            if (cmsContextSvc.IsContextValid)
            {
                var cacheService = ServiceFactory.CreateCacheService();
                item = cacheService.Get<RegistrationItem>(idKey.AbsoluteUri, CacheLifetime.Application);
            }
            return item;
        }
        
        // HACK: Okay, this is funky because we have our WebUi Server controls dynamically 
        // rendering JavaScript, CSS, but, there appears to be issues when we cache these 
        // dynamic requests like flat files. Therefore, we needed a way to know when 
        // certain requests are dynamic and others are actually flat files.
        public static void SetRegistrationItem(RegistrationItem item)
        {
            // Any other item is not cached at all, so GetRegistrationItem keeps returning null for
            // it, and IsRegistered creates and saves it again on later requests.
            if (RegisterUtilities.isStaticFile(item.Path) && 
                RegisterUtilities.IsCacheable(item.Path))
            {
                lock (JavaScriptResolver.threadlock)
                {
                    var idKey = RegisterUtilities.GetIdCacheKey(item.ID);
                    var ctxsvc = ServiceFactory.CreateCmsContextService();
                    var path = new Uri(ctxsvc.MapPath(item.Path));
                    var cacheDependency = new System.Web.Caching.CacheDependency(
                        ctxsvc.UrlDecode(path.LocalPath), DateTime.UtcNow);

                    var cacheService = ServiceFactory.CreateCacheService();
                    
                    // An existing entry is removed first, and then the new item is stored with
                    // application lifetime under the same key.
                    if (cacheService.Get<RegistrationItem>(idKey.AbsoluteUri) != null)
                    {
                        cacheService.Remove(idKey.AbsoluteUri, CacheLifetime.Application);
                    }

                    cacheService.Set(idKey.AbsoluteUri, item, CacheLifetime.Application);
                    

                }
            }
        }

        /// <summary>
        /// A file counts as static when its extension contains "js" or "css", ignoring case and as
        /// a substring, and the path has no query string. Examples: "/a/b.JS" gives true,
        /// "/a/b.js?x=1" gives false, and "/a/b.aspx" gives false.
        /// </summary>
        public static bool isStaticFile(string path)
        {
            bool isStatic = true;
            bool hasNonStaticExtension =
                Path.GetExtension(path).ToLower().Contains("js") ? true :
                Path.GetExtension(path).ToLower().Contains("css") ? true : false;
            bool hasQuery = path.Contains("?");

            if (!hasNonStaticExtension || hasQuery)
            {
                isStatic = false;
            }

            return isStatic;
        }

        /// <summary>
        ///     Finds a <see cref="Control"/> with the specified id using <paramref name="container"/> NamingContainer.
        /// </summary>
        /// <param name="parentControl"> 
        ///     The primary, or root, control (parent control) on which to perform the recursive search. See remarks section for detailed usage.
        /// </param>
        /// <param name="id">
        ///     The identifier for the control to be found.
        /// </param>
        /// <returns>
        ///     A <see cref="Control"/> with the specified id, using Container.NamingContainer, or a null reference (Nothing in Visual Basic) if the control is not locatable.
        /// </returns>
        public static Control FindControl(Control parentControl, string id)
        {
            // Search order is the parent's own FindControl, then its naming container's
            // FindControl, then a pass over direct children. That pass compares IDs exactly and
            // looks one level into any AjaxCallbackContainer child. It returns the first hit or
            // null and does not search deeper.
            System.Web.UI.Control foundControl = null;

            try
            {
                foundControl = parentControl.FindControl(id);

                // If not found, look for it in using the parentControl's naming container
                if (foundControl == null && parentControl.NamingContainer != null)
                {
                    foundControl = parentControl.NamingContainer.FindControl(id);
                }

                // OK, maybe it is in one of the parentControl's children's NamingContainer --
                // retest the main collection, then recurse through child controls' NamingContainers
                if (foundControl == null)
                {
                    foreach (Control item in parentControl.Controls)
                    {
                        if (item.ID == id)
                        {
                            foundControl = item;
                            break;
                        }
                        else if (item is AjaxCallbackContainer)
                        {
                            foreach (Control namingItem in item.Controls)
                            {
                                if (namingItem.ID == id)
                                {
                                    foundControl = namingItem;
                                    break;
                                }
                            }
                            if (foundControl != null) { break; }
                        }
                    }
                }
            }
            catch
            {
                throw;
            }

            return foundControl;
        }

        /// <summary>
        /// Returns the DescriptionAttribute text on the enum member, or the member name when it has
        /// none. For example, a member Scripts marked [Description("/js")] gives "/js", and an
        /// unmarked one gives "Scripts".
        /// </summary>
        public static string GetManagedPath(Enum e)
        {
            var attributes = (DescriptionAttribute[])e.GetType().GetField(e.ToString()).GetCustomAttributes(typeof(DescriptionAttribute), false);
            if (attributes.Length > 0)
            {
                return attributes[0].Description;
            }
            return e.ToString();
        }

        /// <summary>
        /// Throws an exception if the current key is being used to register another file.
        /// </summary>
        /// <param name="header"></param>
        /// <param name="id"></param>
        /// <param name="path"></param>
        public static void ValidatePath(Control header, string id, string path, ComponentType componentType)
        {
            // Throws only when an item is cached under this id and its path differs ignoring case;
            // an uncached id, or the same path in any case, passes.
            var cachedItem = RegisterUtilities.GetRegistrationItem(id);
            if (cachedItem != null &&
                cachedItem.Path.ToLower() != path.ToLower())
            {
                var message = RegisterUtilities.GetDuplicateKeyErrorMessage(id, path, header);
                throw new RegistrationException(message, RegistrationException.Level.Error);
            }
        }


        public static Control ValidatePageHead(Control control)
        {
            // During a callback the control itself is the starting candidate; otherwise it is the
            // page's Header. If that is not an HtmlHead, the control or its parent is taken when
            // either one is.
            Control head = (control.Page.IsCallback) ? control : control.Page.Header;
            if (!(head is System.Web.UI.HtmlControls.HtmlHead))
            {
                if (control is System.Web.UI.HtmlControls.HtmlHead)
                {
                    head = control;
                }
                else if (control.Parent is System.Web.UI.HtmlControls.HtmlHead)
                {
                    head = control.Parent;
                }
            }
            // Only a null candidate throws. In a callback where no HtmlHead is found, the control
            // itself is returned.
            if (head == null)
            {
                throw new ApplicationException("Control requires a HEAD tag with runat=\"server\".");
            }
            return head;
        }

        /// <summary>
        /// Every character other than ASCII letters, digits, '.', '-' and '_' becomes '_', and '_'
        /// is prefixed when the result does not start with a letter or '_'. Example: "1 main.js"
        /// becomes "1_main.js" and then "_1_main.js".
        /// </summary>
        public static string SafeId(string id)
        {
            if (string.IsNullOrEmpty(id))
            {
                throw new ArgumentException("SafeId: id cannot be empty or null");
            }
            var safeId = _SafeReplace.Replace(id, "_");
            if (!_FirstChar.IsMatch(safeId))
            {
                safeId = "_" + safeId;
            }
            return safeId;
        }

        /// <summary>
        /// Matches a single disallowed character; Replace changes each occurrence.
        /// </summary>
        private static Regex _SafeReplace =
            new Regex("[^A-Za-z0-9\\.\\-_]");

        /// <summary>
        /// A valid first character is an ASCII letter or an underscore.
        /// </summary>
        private static Regex _FirstChar =
            new Regex("^[A-Za-z_]");

        /// <summary>
        /// Adds five random lower case letters. Random.Next excludes its upper bound, so 'z' never
        /// appears. The shared Random is used under a lock.
        /// </summary>
        public static string UniqueId(string id)
        {
            lock (random)
            {
                // Repeat only drives five iterations, and the upper-case letters are lowered at
                // the end, so UniqueId("btn") gives something like "btnqwert".
                return id + new string(Enumerable.Repeat(1, 5)
                    .Select(i => (char)random.Next('A', 'Z')).ToArray()).ToLower();
            }
        }

        /// <summary>
        /// Normalizes a path to a valid full path
        /// </summary>
        /// <param name="path"></param>
        /// <returns></returns>
        public static string GetFullPath(string path)
        {
            var page = HttpContext.Current.Handler as System.Web.UI.Page;
            path = page.ResolveUrl(path);
            return Regex.Replace(
                Path.Combine(
                    Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath).Length > 0 ?
                        HttpContext.Current.Request.CurrentExecutionFilePath.Replace(
                        Path.GetFileName(HttpContext.Current.Request.CurrentExecutionFilePath),
                        string.Empty) : "",
                    path), @"(?<!:)//", "/", RegexOptions.Multiline);
        }

        /// <summary>
        /// Branches on the browser name: "IE" and "Firefox" have their own target lists, and any
        /// other browser matches only All (and Generic and Current, which share its value). Without
        /// an HttpContext the result is false. Example: IE with MajorVersion 7 matches All, AllIE,
        /// IE7, LessThanEqualToIE7 and LessThanEqualToIE8, but not IE8 or IE6.
        /// </summary>
        public static bool IsBrowserTarget(BrowserTarget browserTarget)
        {
            bool isBrowserTarget = false;

            if (System.Web.HttpContext.Current == null)
            {
                return isBrowserTarget;
            }
            HttpBrowserCapabilities browser = HttpContext.Current.Request.Browser;
            switch (browser.Browser)
            {
                case "IE":
                    switch (browserTarget)
                    {
                        case BrowserTarget.All:
                            isBrowserTarget = true;
                            break;
                        case BrowserTarget.AllIE:
                            isBrowserTarget = true;
                            break;
                        case BrowserTarget.IE8:
                            if (browser.MajorVersion == 8)
                                isBrowserTarget = true;
                            break;
                        case BrowserTarget.LessThanEqualToIE8:
                            if (browser.MajorVersion <= 8)
                                isBrowserTarget = true;
                            break;
                        case BrowserTarget.IE7:
                            if (browser.MajorVersion == 7)
                                isBrowserTarget = true;
                            break;
                        case BrowserTarget.LessThanEqualToIE7:
                            if (browser.MajorVersion <= 7)
                                isBrowserTarget = true;
                            break;
                        case BrowserTarget.IE6:
                            if (browser.MajorVersion == 6)
                                isBrowserTarget = true;
                            break;
                        case BrowserTarget.LessThanEqualToIE6:
                            if (browser.MajorVersion <= 6)
                                isBrowserTarget = true;
                            break;
                    }
                    break;
                case "Firefox":
                    switch (browserTarget)
                    {
                        case BrowserTarget.All:
                            isBrowserTarget = true;
                            break;
                        case BrowserTarget.AllFF:
                            isBrowserTarget = true;
                            break;
                        case BrowserTarget.LessThanEqualToFF3_1:
                            if ((browser.MajorVersion + browser.MinorVersion) <= 3.1)
                                isBrowserTarget = true;
                            break;
                    }
                    break;
                default:
                    if (browserTarget == BrowserTarget.All)
                        isBrowserTarget = true;
                    break;
            }

            return isBrowserTarget;
        }

        /// <summary>
        /// Type of ValidatePath's componentType parameter.
        /// </summary>
        public enum ComponentType
        {
            Css,
            Js
        }

        /// <summary>
        /// Request selects HttpContext.Items or a request lifetime; Runtime selects
        /// HttpRuntime.Cache or the cache service's default lifetime.
        /// </summary>
        public enum CacheScope
        {
            Request,
            Runtime
        }

        /// <summary>
        /// Selects which control RebuildRegistration uses to cache contents and which configuration
        /// flag turns on minification.
        /// </summary>
        public enum MinificationFormat
        {
            Css,
            Js
        }
        
    }
}
