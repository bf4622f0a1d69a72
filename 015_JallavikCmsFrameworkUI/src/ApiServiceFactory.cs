/*
 * Creates a service locator by reflection the first time this class is used, then routes every
 * typed lookup and registration through it. If creating it throws, the error is written to the
 * console and the locator stays null.
 */
using System;

using Jallavik.Cms.Common;
using Jallavik.Cms.Contracts;
using Jallavik.Cms.Framework.UI.Configuration;

namespace Jallavik.Cms.Framework.UI
{
    public class ApiServiceFactory
    {
        private static readonly IServiceLocator ServiceLocator;
        private static readonly object obj = new object();

        static ApiServiceFactory()
        {
            try
            {
                lock (obj)
                {
                    var instance = Activator.CreateInstance("Jallavik.Cms.Framework.UI.Services", "Jallavik.Cms.Framework.UI.Services.ServiceLocator");
                    // The as cast yields null when the created object does not implement
                    // IServiceLocator.
                    ServiceLocator = instance.Unwrap() as IServiceLocator;
                    
                }
            }
            catch (Exception e)
            {
                Console.WriteLine(e);
            }
        }

        public static T Get<T>()
        {
            return ServiceLocator.Get<T>();
        }

        public static T Get<T>(EkRequestInformation requestInformation) where T : ICmsObject
        {
            var t = ServiceLocator.Get<T>();
            // Stamps the caller's request details onto the resolved object before returning it.
            t.RequestInformation = requestInformation;
            return t;
        }

        public static T Get<T>(Type type) where T : class
        {
            return ServiceLocator.Get<T>(type);
        }

        internal static void Register(string fullTypeName)
        {
            ServiceLocator.Register(fullTypeName);
        }
    }
}
