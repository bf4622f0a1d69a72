using System;
using System.Collections.Generic;
using System.Web.Http.Dependencies;

namespace Jallavik.Cms.DependencyResolution
{
	/// <summary>
	/// Jallavik decorator for the <see cref="IDependencyResolver"/>.
	/// </summary>
	public abstract class JallavikDepedencyResolverDecorator : IDependencyResolver
	{
		/// <summary>
		/// May be null; each member below then returns null, which lets a derived resolver fall
		/// back to another source.
		/// </summary>
		private readonly IDependencyResolver resolver;

		/// <summary>
		/// Creates the the decorator of <see cref="IDependencyResolver"/>.
		/// </summary>
		/// <param name="resolver">A Dependency resolver instance.</param>
		internal JallavikDepedencyResolverDecorator(IDependencyResolver resolver)
		{
			this.resolver = resolver;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.BeginScope"/>
		/// </summary>
		public virtual IDependencyScope BeginScope()
		{
			// Returning null rather than throwing signals the caller to try its own fallback.
			return (resolver != null) ? resolver.BeginScope() : null;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetService"/>
		/// </summary>
		/// <param name="serviceType">A particular type of services to get.</param>
		public virtual object GetService(Type serviceType)
		{
			return (resolver != null) ? resolver.GetService(serviceType) : null;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetServices"/>
		/// </summary>
		/// <param name="serviceType">Group Services types to get.</param>
		/// <returns></returns>
		public virtual IEnumerable<object> GetServices(Type serviceType)
		{
			return (resolver != null) ? resolver.GetServices(serviceType) : null;
		}

		/// <summary>
		/// Cleans up the resolver instance.
		/// </summary>
		public virtual void Dispose()
		{
			// The decorator owns the wrapped resolver, so disposing the decorator disposes it too.
			if (resolver != null)
			{
				resolver.Dispose();
			}
		}
	}	
}
