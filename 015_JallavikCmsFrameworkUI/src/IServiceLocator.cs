using System;

namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// Interface that all implementations of the IOC container must implement.
    /// The intention is that the implementation of the container can be changed 
    /// without affecting other code by configuration.
    /// </summary>
    public interface IServiceLocator
    {
        /// <summary>
        /// Get a service implementation from the IOC container by the full name of the type
        /// </summary>
        /// <typeparam name="T">interface type</typeparam>
        /// <returns>Implementation of service</returns>
        T Get<T>();

        /// <summary>
        /// Get a service implementation from the IOC container by a type
        /// </summary>
        /// <typeparam name="T">interface type</typeparam>
        /// <param name="type">the type to retrieve</param>
        /// <returns>Implementation of service</returns>
        T Get<T>(Type type);

        /// <summary>
        /// Load a type into the container by its full name
        /// </summary>
        /// <param name="fullTypeName">the full name of the type</param>
        void Register(string fullTypeName);
    }
}
