/*
 * Turns one of four context services into a script that merges its serialized state into the
 * client-side Jallavik.Context object. Register first makes sure the core scripts are registered
 * and picks the service by DyanmicScript. It then serializes the service with
 * JavaScriptSerializer, wraps the JSON through GetContextJson and registers the result as a script
 * block without the ready wrapper.
 */
namespace Jallavik.Cms.Framework.UI
{
    using Jallavik.Cms.Interfaces.Context;
    using System.Web.UI;
    using System.Web.Script.Serialization;

    public class DynamicComponent : Component
    {
        /// <summary>
        /// Dynamically registered script item
        /// </summary>
        internal enum DynamicScriptItem
        {
            Cms,
            Localization,
            PageBuilder,
            User
        }

        /// <summary>
        /// Selects which context service Register serializes; left unset it holds Cms, the first
        /// enum member.
        /// </summary>
        internal DynamicScriptItem DyanmicScript { get; set; }

        public override void Register(Control control)
        {
            // Context scripts extend the Jallavik object, so the core scripts must be registered
            // first.
            Packages.JallavikCoreJS.Register(control, true);

            // If DyanmicScript holds a value outside the four cases, no case runs and an empty
            // script is registered.
            var jsonString = string.Empty;
            var serializer = new JavaScriptSerializer();

            switch (DyanmicScript)
            {
                case DynamicScriptItem.Cms:                  
                    ICmsContextService entity = ServiceFactory.CreateCmsContextService();
                    jsonString = GetContextJson("Cms", serializer.Serialize(entity));
                    break;
                
                case DynamicScriptItem.Localization:                
                    ILocalizationContextService localization = ServiceFactory.CreateLocalizationContextService();
                    jsonString = GetContextJson("Localization", serializer.Serialize(localization));
                    break;
                
                case DynamicScriptItem.PageBuilder:                
                    IPageBuilderContextService pageBuilder = ServiceFactory.CreatePageBuilderContextService();
                    jsonString = GetContextJson("PageBuilder", serializer.Serialize(pageBuilder));
                    break;
                
                case DynamicScriptItem.User:
                    IUserContextService user = ServiceFactory.CreateUserContextService();
                    jsonString = GetContextJson("User", serializer.Serialize(user));
                    break;
            }

            // With onReady false, RegisterJavaScriptBlock neither wraps the block in
            // Jallavik.ready nor registers the core package. This is why Register registers the
            // core scripts itself at its start.
            JavaScriptResolver.RegisterJavaScriptBlock(control, jsonString, false);
        }

        private string GetContextJson(string namespaceObject, string jsonString)
        {
            // A deep extend merges into Jallavik.Context, e.g. "$jallavik.extend(true, Jallavik,
            // {Context:{User:{...}}});".
            return "$jallavik.extend(true, Jallavik, {Context:{" + namespaceObject + ":" + jsonString + "}});";
        }
    }
}
