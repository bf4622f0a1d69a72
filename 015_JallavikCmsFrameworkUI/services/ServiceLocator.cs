using System;

namespace Jallavik.Cms.Framework.UI.Services
{
    /// <summary>
    /// The service locator that ApiServiceFactory loads by name: the API objects (managers,
    /// business objects, controllers) come from the ObjectFactory's container, that is from the
    /// jallavik.framework.services section.
    /// </summary>
    public class ServiceLocator : IServiceLocator
    {
        public T Get<T>()
        {
            return ObjectFactory.Get<T>();
        }

        public T Get<T>(Type type)
        {
            return ObjectFactory.Get<T>(type);
        }

        public void Register(string fullTypeName)
        {
            ObjectFactory.Register(fullTypeName);
        }
    }
}
