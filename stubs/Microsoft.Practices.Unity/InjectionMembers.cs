// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;
using System.Linq;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// A registration detail (constructor, property) handed on as its Unity 5 counterpart.
    /// </summary>
    public abstract class InjectionMember
    {
        internal abstract global::Unity.Injection.InjectionMember ToUnity();

        internal static object ToUnityValue(object value)
        {
            var resolved = value as ResolvedParameter;
            return resolved != null ? new global::Unity.Injection.ResolvedParameter(resolved.ParameterType, resolved.Name) : value;
        }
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
            return new global::Unity.Injection.InjectionConstructor(parameterValues.Select(ToUnityValue).ToArray());
        }
    }

    /// <summary>
    /// Sets a property when the object is built.
    /// </summary>
    public class InjectionProperty : InjectionMember
    {
        private readonly string propertyName;
        private readonly object propertyValue;

        public InjectionProperty(string propertyName, object propertyValue)
        {
            this.propertyName = propertyName;
            this.propertyValue = propertyValue;
        }

        internal override global::Unity.Injection.InjectionMember ToUnity()
        {
            return new global::Unity.Injection.InjectionProperty(propertyName, ToUnityValue(propertyValue));
        }
    }

    /// <summary>
    /// A value that the container resolves (by type and optional name) when it builds the object.
    /// </summary>
    public class ResolvedParameter
    {
        public ResolvedParameter(Type parameterType, string name)
        {
            ParameterType = parameterType;
            Name = name;
        }

        public Type ParameterType { get; private set; }

        public string Name { get; private set; }
    }

    /// <summary>
    /// Marks the constructor the container is to use.
    /// </summary>
    [AttributeUsage(AttributeTargets.Constructor)]
    public sealed class InjectionConstructorAttribute : Attribute
    {
    }
}
