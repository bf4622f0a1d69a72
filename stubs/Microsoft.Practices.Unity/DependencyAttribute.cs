// Stand-in for Microsoft.Practices.Unity (Unity 2.x API): marks a property or parameter to be filled
// from the container, under an optional registration name.
using System;

namespace Microsoft.Practices.Unity
{
    [AttributeUsage(AttributeTargets.Property | AttributeTargets.Parameter | AttributeTargets.Field)]
    public sealed class DependencyAttribute : Attribute
    {
        public DependencyAttribute() : this(null) { }

        public DependencyAttribute(string name)
        {
            Name = name;
        }

        /// <summary>The registration name to resolve; null for the default registration.</summary>
        public string Name { get; private set; }
    }
}
