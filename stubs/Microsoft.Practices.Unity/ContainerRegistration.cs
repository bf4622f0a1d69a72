// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// One registration of a container, as listed by IUnityContainer.Registrations.
    /// </summary>
    public class ContainerRegistration
    {
        internal ContainerRegistration(Type registeredType, Type mappedToType)
        {
            RegisteredType = registeredType;
            MappedToType = mappedToType;
        }

        public Type RegisteredType { get; private set; }

        public Type MappedToType { get; private set; }
    }

    /// <summary>
    /// Thrown when the container cannot build what was asked for.
    /// </summary>
    public class ResolutionFailedException : Exception
    {
        public ResolutionFailedException(Type typeRequested, string nameRequested, Exception innerException)
            : base(string.Format("Resolution of the dependency failed, type = \"{0}\", name = \"{1}\".", typeRequested, nameRequested ?? "(none)"), innerException)
        {
        }
    }

    /// <summary>
    /// Base of the container extensions that AddNewExtension and Configure work with.
    /// </summary>
    public abstract class UnityContainerExtension
    {
        internal void InitializeExtension()
        {
            Initialize();
        }

        protected abstract void Initialize();
    }
}
