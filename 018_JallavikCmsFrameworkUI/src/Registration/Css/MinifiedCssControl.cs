/*
 * Creates a stylesheet link for one file, with an optional media attribute, whose href is the CSS
 * handler path followed by the file's id from RegisterUtilities.GetId. Before linking, it caches
 * the minified contents through CacheCss. It passes a CacheControlProxy filled from any cached
 * RegistrationItem, so the earlier registrant's ID, type and naming container go with the
 * contents.
 */
namespace Jallavik.Cms.Framework.UI.Registration.Css
{
    using System;
    using System.Web.UI;

    internal class MinifiedCssControl : JallavikCssControl
    {
        public static JallavikCssControl Create(string path, string media)
        {
            var c = new MinifiedCssControl();
            c.TagName = "link";
            c.Attributes.Add("rel", "stylesheet");
            c.Attributes.Add("type", "text/css");

            if (!String.IsNullOrEmpty(media)) { c.Attributes.Add("media", media); }

            // Id the control
            var id = RegisterUtilities.GetId(path);
            var cachableControl = new CacheControlProxy();
            var cachedItem = RegisterUtilities.GetRegistrationItem(id);
            if (cachedItem != null)
            {
                cachableControl.ID = cachedItem.RegisteredById;
                cachableControl.TypeProxy = cachedItem.RegisteredByType;
                cachableControl.NamingContainerProxy = cachedItem.RegisteredByNamingContainer;
            }

            CacheCss(cachableControl, id, true);
            
            c.Attributes.Add("href", CssResolver.HandlerPath + id);
            return c;
        }
    }
}
