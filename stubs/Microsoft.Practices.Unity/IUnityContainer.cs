// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// The container as the Unity 2.x callers see it.
    /// </summary>
    public interface IUnityContainer : IDisposable
    {
        IUnityContainer RegisterType(Type from, Type to, string name, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers);

        IUnityContainer RegisterInstance(Type t, string name, object instance, LifetimeManager lifetime);

        object Resolve(Type t, string name, params ResolverOverride[] resolverOverrides);

        IEnumerable<object> ResolveAll(Type t, params ResolverOverride[] resolverOverrides);

        bool IsRegistered(Type t, string name);

        IUnityContainer AddExtension(UnityContainerExtension extension);

        object Configure(Type configurationInterface);

        IUnityContainer CreateChildContainer();

        IEnumerable<ContainerRegistration> Registrations { get; }
    }
}
