// Stand-in for Unity's interception extension (Microsoft.Practices.Unity.Interception, namespace
// Microsoft.Practices.Unity.InterceptionExtension): the members the project's code calls. The
// extension keeps which interceptor each type (and name) is to be built with; it wraps no objects
// itself, so the objects the container builds run their own code as they are.
using System;
using System.Collections.Generic;

namespace Microsoft.Practices.Unity.InterceptionExtension
{
    /// <summary>An interceptor that works on the instances the container builds.</summary>
    public interface IInstanceInterceptor
    {
    }

    /// <summary>Intercepts through a transparent proxy of the instance (MarshalByRefObject or an interface).</summary>
    public class TransparentProxyInterceptor : IInstanceInterceptor
    {
    }

    /// <summary>Gives a class or member a tag that interception policies can match.</summary>
    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Interface | AttributeTargets.Method | AttributeTargets.Property, AllowMultiple = true)]
    public sealed class TagAttribute : Attribute
    {
        public TagAttribute(string tag)
        {
            Tag = tag;
        }

        public string Tag { get; private set; }
    }

    /// <summary>The container extension that holds the interceptor chosen for each type and name.</summary>
    public class Interception : UnityContainerExtension
    {
        private readonly Dictionary<Tuple<Type, string>, IInstanceInterceptor> _interceptors = new Dictionary<Tuple<Type, string>, IInstanceInterceptor>();

        protected override void Initialize()
        {
        }

        public Interception SetInterceptorFor<T>(IInstanceInterceptor interceptor)
        {
            return SetInterceptorFor(typeof(T), null, interceptor);
        }

        public Interception SetInterceptorFor<T>(string name, IInstanceInterceptor interceptor)
        {
            return SetInterceptorFor(typeof(T), name, interceptor);
        }

        public Interception SetInterceptorFor(Type typeToIntercept, string name, IInstanceInterceptor interceptor)
        {
            if (typeToIntercept == null) throw new ArgumentNullException("typeToIntercept");
            if (interceptor == null) throw new ArgumentNullException("interceptor");
            _interceptors[Tuple.Create(typeToIntercept, name)] = interceptor;
            return this;
        }
    }
}
