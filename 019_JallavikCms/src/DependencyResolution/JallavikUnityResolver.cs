using System;
using System.Collections.Generic;
using System.Linq;
using System.Web.Http.Controllers;
using System.Web.Http.Dependencies;
using Microsoft.Practices.Unity;

namespace Jallavik.Cms.DependencyResolution
{
	/// <summary>
	/// Jallavik implementation of <see cref="IDependencyResolver"/> to work with the new unity version.
	/// </summary>
	public class JallavikUnityResolver : JallavikDepedencyResolverDecorator
	{
		/// <summary>
		/// A unity container instance to resolve dependencies.
		/// </summary>
		protected readonly IUnityContainer Unity;

		/// <summary>
		/// Creates the instance of this class.
		/// </summary>
		/// <param name="customResolver">A custom implemenation that have been configure to use the <see cref="IDependencyResolver"/> from web http.</param>
		/// <param name="container">A unity container loaded by default.</param>
		public JallavikUnityResolver(IDependencyResolver customResolver, IUnityContainer container)
			: base(customResolver)
		{
			// Held for every lookup that the wrapped resolver cannot answer.
			this.Unity = container;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.BeginScope"/>
		/// </summary>
		public override IDependencyScope BeginScope()
		{
			// Hands back this resolver as the scope itself, so no child container is made and
			// disposing the scope does nothing.
			return this;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetService"/>
		/// </summary>
		/// <remarks>
		/// Get one instance of a services, controllers or registered class.
		/// </remarks>
		/// <param name="serviceType">A particular type of services to get.</param>
		public override object GetService(Type serviceType)
		{
			object service = null;

			try
			{
				var result = base.GetService(serviceType);

				// Controllers are resolved even when not registered, since Unity can build
				// concrete types; any failure from that build is rethrown.
				if (result == null && typeof(IHttpController).IsAssignableFrom(serviceType))
				{
						service = this.Unity.Resolve(serviceType);
				}
				else if (result == null)
				{
					// Other types go to Unity only if registered, so null goes back to Web API for
					// its own defaults.
					service = this.Unity.IsRegistered(serviceType) ? this.Unity.Resolve(serviceType) : null;
				}
				else
				{
					service = result;
				}
			}
			catch(Exception)
			{
				throw;
			}

			return service;
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetServices"/>
		/// </summary>
		/// <remarks>
		/// Groups collection of object instances registered in the IoC.
		/// </remarks>
		/// <param name="serviceType">Group Services types to get.</param>
		/// <returns></returns>
		public override IEnumerable<object> GetServices(Type serviceType)
		{
			IEnumerable<object> services = null;

			try
			{
				var result = base.GetServices(serviceType);
				// Falls back to ResolveAll only for registered types; otherwise returns null.
				services = (result == null) ? (this.Unity.IsRegistered(serviceType) ? this.Unity.ResolveAll(serviceType) : null) : result;
			}
			catch(Exception)
			{
				throw;
			}
			
			return services;
		}

		/// <summary>
		/// Empty so that ending a request scope, which is this same object, cannot dispose the
		/// shared container or the wrapped resolver.
		/// </summary>
		public override void Dispose()
		{
		}		
	}
}
