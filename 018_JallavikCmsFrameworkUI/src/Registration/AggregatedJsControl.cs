/*
 * Builds script tags whose src points at the JavaScript handler with several file ids joined by
 * "+", so one request fetches many scripts. Each appended path becomes an id through
 * RegisterUtilities.GetId, and its contents are cached with CacheJs. The id then joins the list
 * that GetPath turns into the URL. When that URL is over 2000 characters, or aggregation is off,
 * Append and Prepend pass the path to the base JallavikJsControl instead. JallavikJsBlockControl
 * only offers a factory for an inline script control with an ID.
 */
namespace Jallavik.Cms.Framework.UI.Registration
{
    using System.Collections.Generic;
    using System.Linq;
    using System.Web.UI;

    internal class AggregatedJsControl : JallavikJsControl
    {
        List<string> _ids;

        private AggregatedJsControl()
        {
            _ids = new List<string>();
        }

        private string GetPath()
        {
            // For ids "111" and "-222" the src is HandlerPath followed by "111+-222".
            return JavaScriptResolver.HandlerPath + string.Join("+", _ids.ToArray());
        }

        public static JallavikJsControl Create(string path, bool minify)
        {
            var c = new AggregatedJsControl();
            c.TagName = "script";
            c.Attributes.Add("type", "text/javascript");
            c.Append(path, minify, true);
            return c;
        }

        public override void Append(string path, bool minify, bool aggregate)
        {
            // too much to aggregate and the length is exceeded
            if (IsURLLengthExceeded || !aggregate)
            {
                base.Append(path, minify, aggregate);
                return;
            }

            // cache the item to the page or already cached using aggregation
            var id = RegisterUtilities.GetId(path);

            var cachableControl = new CacheControlProxy();
            var cachedItem = RegisterUtilities.GetRegistrationItem(id);
            if (cachedItem != null)
            {
                cachableControl.ID = cachedItem.RegisteredById;
                cachableControl.TypeProxy = cachedItem.RegisteredByType;
                cachableControl.NamingContainerProxy = cachedItem.RegisteredByNamingContainer;
            }

            CacheJs(cachableControl, id, minify);
            
            _ids.Add(id);
            this.Attributes.Add("src", GetPath());
        }

        /// <summary>
        /// The check runs before the next id is added, so the final URL can exceed 2000 characters
        /// by the length of one id.
        /// </summary>
        public override bool IsURLLengthExceeded
        {
            get { return GetPath().Length > 2000; }
        }

        public override void Prepend(string path, bool minify, bool aggregate)
        {
            // too much to aggregate and the length is exceeded
            if (IsURLLengthExceeded)
            {
                base.Prepend(path, minify, aggregate);
                return;
            }

            // cache the item to the page
            var id = RegisterUtilities.GetId(path);
            CacheJs(this, id, minify);

            // add to front
            _ids.Insert(0, id);
            this.Attributes.Add("src", GetPath());
        }
    }

    public class JallavikJsBlockControl : JallavikJsControl
    {
        public static JallavikJsControl Create(string id)
        {
            // Creates a plain JallavikJsControl, not this subclass.
            var c = new JallavikJsControl();
            c.ID = id;
            c.Attributes.Add("type", "text/javascript");
            return c;
        }
    }
}
