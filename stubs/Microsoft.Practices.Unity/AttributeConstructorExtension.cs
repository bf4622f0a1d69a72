// Stand-in for Microsoft.Practices.Unity (Unity 2.x API); the work is handed on to the Unity 5 package.
using System.Collections.Generic;
using System.Linq;

namespace Microsoft.Practices.Unity
{
    /// <summary>
    /// Makes the Unity 5 container build through the constructor marked [InjectionConstructor]
    /// (this assembly's attribute) when a type has several.
    /// </summary>
    internal sealed class AttributeConstructorExtension : global::Unity.Extension.UnityContainerExtension
    {
        protected override void Initialize()
        {
            foreach (var processor in ((IEnumerable<global::Unity.Processors.MemberProcessor>)Context.BuildPlanStrategies).OfType<global::Unity.Processors.ConstructorProcessor>())
            {
                var select = processor.SelectMethod;
                processor.SelectMethod = (type, constructors) =>
                    (object)constructors.FirstOrDefault(c => c.IsDefined(typeof(InjectionConstructorAttribute), false)) ?? select(type, constructors);
            }
        }
    }
}
