// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// A value given at resolve time in place of what the container would supply.
    /// </summary>
    public abstract class ResolverOverride
    {
        internal abstract IEnumerable<global::Unity.Resolution.ResolverOverride> ToUnityOverrides();

        internal static global::Unity.Resolution.ResolverOverride[] ToUnity(ResolverOverride[] overrides)
        {
            return (overrides ?? new ResolverOverride[0]).Where(o => o != null).SelectMany(o => o.ToUnityOverrides()).ToArray();
        }

        /// <summary>
        /// Limits the override to objects of type T.
        /// </summary>
        public ResolverOverride OnType<T>()
        {
            return new TypeBasedOverride(typeof(T), this);
        }

        private sealed class TypeBasedOverride : ResolverOverride
        {
            private readonly Type targetType;
            private readonly ResolverOverride inner;

            public TypeBasedOverride(Type targetType, ResolverOverride inner)
            {
                this.targetType = targetType;
                this.inner = inner;
            }

            internal override IEnumerable<global::Unity.Resolution.ResolverOverride> ToUnityOverrides()
            {
                return inner.ToUnityOverrides().Select(o => o.OnType(targetType));
            }
        }
    }

    /// <summary>
    /// Several constructor parameter overrides, written as a collection initializer.
    /// </summary>
    public class ParameterOverrides : ResolverOverride, IEnumerable
    {
        private readonly List<global::Unity.Resolution.ResolverOverride> overrides = new List<global::Unity.Resolution.ResolverOverride>();

        public void Add(string parameterName, object parameterValue)
        {
            overrides.Add(new global::Unity.Resolution.ParameterOverride(parameterName, parameterValue));
        }

        public IEnumerator GetEnumerator()
        {
            return overrides.GetEnumerator();
        }

        internal override IEnumerable<global::Unity.Resolution.ResolverOverride> ToUnityOverrides()
        {
            return overrides;
        }
    }
}
