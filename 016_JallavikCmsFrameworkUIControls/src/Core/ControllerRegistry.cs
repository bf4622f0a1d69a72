using System;

using Jallavik.Cms.Framework.UI.MVC;

namespace Jallavik.Cms.Framework.UI.Controls.Core 
{
    /// <summary>
    /// Controller registry for controllers
    /// </summary>
    public static class ControllerRegistry 
    {
        /// <summary>
        /// Key for controller registry to avoid conflicts
        /// </summary>
        /// <param name="id">ID of control</param>
        /// <returns></returns>
        private static string Key(string id)
        {
            // The prefix keeps controller entries apart from other HttpContext.Items keys; an id
            // "list" becomes "jallavik:ui:controller:id:list".
            return String.Format("jallavik:ui:controller:id:{0}", id);
        }

        /// <summary>
        /// Gets a controller with the specificed id
        /// </summary>
        /// <typeparam name="TM">Model type</typeparam>
        /// <param name="id">Id of the controller</param>
        /// <returns>Icontroller</returns>
        public static UI.MVC.IController<TM> Get<TM>(string id) where TM : class 
        {
            // Entries live only in the current request's Items, so an unknown id returns null, and
            // an entry of another model type throws InvalidCastException.
            return (UI.MVC.IController<TM>)HttpContextFactory.GetHttpContext().Items[Key(id)];
        }

        /// <summary>
        /// Adds a controller to the registry
        /// </summary>
        /// <typeparam name="TM">Type of the model</typeparam>
        /// <param name="id">Id of the control</param>
        /// <param name="controller">Icontroller to add to collection</param>
        public static void Set<TM>(string id, UI.MVC.IController<TM> controller) where TM : class 
        {
            // Setting the same id again replaces the earlier controller for the rest of the
            // request.
            HttpContextFactory.GetHttpContext().Items[Key(id)] = controller;
        }
    }
}
