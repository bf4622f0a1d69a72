/*
 * Resolves MVC controllers through ApiServiceFactory, either by model type alone or by a named
 * implementation type that is registered on demand when the first lookup returns null.
 */
using System;

using Jallavik.Cms.Contracts;
using Jallavik.Cms.Framework.UI.MVC;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;


namespace Jallavik.Cms.Framework.UI
{
    public class ControllerFactory
    {
        private const string SectionName = "ui.unity";

        /// <summary>
        /// Retrieves an instance of a controller.
        /// </summary>
        /// <typeparam name="TM">Controller's model.</typeparam>
        public static MVC.IController<TM> Get<TM>() where TM : class
        {
            return ApiServiceFactory.Get<MVC.IController<TM>>();
        }

        public static TC Get<TC, TM>(string fullTypeName) where TC : class, MVC.IController<TM> where TM : class
        {
            // Type.GetType returns null for names it cannot resolve, such as a type in another
            // assembly given without its assembly name.
            var type = Type.GetType(fullTypeName);
            var instance = ApiServiceFactory.Get<TC>(type);

            if (instance != null)
            {
                return instance;
            }
            else
            {
                // Registers the type by name, then retries once; this second result is returned
                // even if it is null.
                ApiServiceFactory.Register(fullTypeName);
                return ApiServiceFactory.Get<TC>(type);
            }
        }
    }
}
