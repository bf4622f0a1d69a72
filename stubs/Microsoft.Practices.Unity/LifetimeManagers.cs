// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// How long the container keeps what it builds; each registration gets its own Unity 5 manager.
    /// </summary>
    public abstract class LifetimeManager
    {
        internal abstract global::Unity.Lifetime.LifetimeManager CreateUnityManager();
    }

    /// <summary>One object for the life of the container (a singleton).</summary>
    public class ContainerControlledLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager CreateUnityManager()
        {
            return new global::Unity.Lifetime.ContainerControlledLifetimeManager();
        }
    }

    /// <summary>A new object on every resolve.</summary>
    public class TransientLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager CreateUnityManager()
        {
            return new global::Unity.Lifetime.TransientLifetimeManager();
        }
    }

    /// <summary>One object per thread.</summary>
    public class PerThreadLifetimeManager : LifetimeManager
    {
        internal override global::Unity.Lifetime.LifetimeManager CreateUnityManager()
        {
            return new global::Unity.Lifetime.PerThreadLifetimeManager();
        }
    }
}
