// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// A Unity 2.x-style container over a Unity 5 container.
    /// </summary>
    public class UnityContainer : IUnityContainer
    {
        private readonly global::Unity.IUnityContainer inner;
        private readonly List<UnityContainerExtension> extensions = new List<UnityContainerExtension>();

        public UnityContainer()
            : this(new global::Unity.UnityContainer().AddExtension(new AttributeConstructorExtension()))
        {
        }

        private UnityContainer(global::Unity.IUnityContainer inner)
        {
            this.inner = inner;
            // As in Unity 2, the container resolves itself for constructors that take it.
            inner.RegisterInstance(typeof(IUnityContainer), null, this, new global::Unity.Lifetime.ExternallyControlledLifetimeManager());
        }

        public IUnityContainer RegisterType(Type from, Type to, string name, LifetimeManager lifetimeManager, params InjectionMember[] injectionMembers)
        {
            var members = (injectionMembers ?? new InjectionMember[0]).Select(m => m.ToUnity()).ToArray();
            var lifetime = lifetimeManager == null ? null : (global::Unity.Lifetime.ITypeLifetimeManager)lifetimeManager.CreateUnityManager();
            inner.RegisterType(from ?? to, to, name, lifetime, members);
            return this;
        }

        public IUnityContainer RegisterInstance(Type t, string name, object instance, LifetimeManager lifetime)
        {
            // A null lifetime is taken as container-controlled in this stub, while Unity 2 rejects
            // a null lifetime with an ArgumentNullException.
            var manager = lifetime == null ? new global::Unity.Lifetime.ContainerControlledLifetimeManager() : lifetime.CreateUnityManager();
            var instanceManager = manager as global::Unity.Lifetime.IInstanceLifetimeManager;
            if (instanceManager != null)
            {
                inner.RegisterInstance(t, name, instance, instanceManager);
            }
            else
            {
                // A per-thread instance is the registering thread's own; other threads get a new
                // object of the instance's type.
                var owner = Thread.CurrentThread.ManagedThreadId;
                var instanceType = instance.GetType();
                inner.RegisterFactory(t, name, (c, type, n) =>
                    Thread.CurrentThread.ManagedThreadId == owner ? instance
                    : instanceType == t ? Activator.CreateInstance(instanceType) : c.Resolve(instanceType, null),
                    (global::Unity.Lifetime.IFactoryLifetimeManager)manager);
            }
            return this;
        }

        public object Resolve(Type t, string name, params ResolverOverride[] resolverOverrides)
        {
            try
            {
                return inner.Resolve(t, name, ResolverOverride.ToUnity(resolverOverrides));
            }
            catch (global::Unity.ResolutionFailedException ex)
            {
                throw new ResolutionFailedException(t, name, ex);
            }
        }

        public IEnumerable<object> ResolveAll(Type t, params ResolverOverride[] resolverOverrides)
        {
            try
            {
                return global::Unity.UnityContainerExtensions.ResolveAll(inner, t, ResolverOverride.ToUnity(resolverOverrides)).ToList();
            }
            catch (global::Unity.ResolutionFailedException ex)
            {
                throw new ResolutionFailedException(t, null, ex);
            }
        }

        public bool IsRegistered(Type t, string name)
        {
            return inner.IsRegistered(t, name);
        }

        public IUnityContainer AddExtension(UnityContainerExtension extension)
        {
            extensions.Add(extension);
            extension.InitializeExtension();
            return this;
        }

        public object Configure(Type configurationInterface)
        {
            return extensions.FirstOrDefault(e => configurationInterface.IsInstanceOfType(e));
        }

        public IUnityContainer CreateChildContainer()
        {
            return new UnityContainer(inner.CreateChildContainer());
        }

        public IEnumerable<ContainerRegistration> Registrations
        {
            get
            {
                return inner.Registrations
                    .Where(r => r.RegisteredType != typeof(IUnityContainer) && r.RegisteredType != typeof(global::Unity.IUnityContainer))
                    .Select(r => new ContainerRegistration(r.RegisteredType, r.MappedToType))
                    .ToList();
            }
        }

        public void Dispose()
        {
            // Only the wrapped container is disposed: the extensions stay in the list and none is
            // disposed, whereas Unity 2 disposes each extension that implements IDisposable and
            // clears its list.
            inner.Dispose();
        }
    }
}
