// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// A registration detail (a constructor) handed on as its Unity 5 counterpart.
    /// </summary>
    public abstract class InjectionMember
    {
        internal abstract global::Unity.Injection.InjectionMember ToUnity();
    }

    /// <summary>
    /// Selects the constructor whose parameters fit the given values and passes those values.
    /// </summary>
    public class InjectionConstructor : InjectionMember
    {
        private readonly object[] parameterValues;

        public InjectionConstructor(params object[] parameterValues)
        {
            this.parameterValues = parameterValues ?? new object[0];
        }

        internal override global::Unity.Injection.InjectionMember ToUnity()
        {
            return new global::Unity.Injection.InjectionConstructor(parameterValues);
        }
    }

    /// <summary>
    /// Marks the constructor the container is to use.
    /// </summary>
    [AttributeUsage(AttributeTargets.Constructor)]
    public sealed class InjectionConstructorAttribute : Attribute
    {
    }
}
