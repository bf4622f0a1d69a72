/*
 * Creates a script tag for one file whose src is the JavaScript handler path followed by the
 * file's id from RegisterUtilities.GetId. Before linking, it caches the minified contents through
 * CacheJs. It passes a CacheControlProxy filled from any cached RegistrationItem, so the earlier
 * registrant's ID, type and naming container go with the contents.
 */
namespace Jallavik.Cms.Framework.UI.Registration
{
    using System.Web.UI;

    /// <summary>
    /// Minifies the javascript doc.
    /// </summary>
    internal class MinifiedJsControl : JallavikJsControl
    {
        public static JallavikJsControl Create(string path)
        {
            var c = new MinifiedJsControl();
            c.TagName = "script";
            c.Attributes.Add("type", "text/javascript");

            #region cache control if it's not cached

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

            CacheJs(cachableControl, id, true);
            #endregion
            c.Attributes.Add("src", JavaScriptResolver.HandlerPath + id);
            return c;
        }
    }
}
