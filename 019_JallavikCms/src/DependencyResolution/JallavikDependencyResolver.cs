using System;
using System.Collections.Generic;
using System.Web.Http;
using System.Web.Http.Dependencies;

namespace Jallavik.Cms.DependencyResolution
{
	/// <summary>
	/// Jallavik <see cref="IDependencyResolver"/>.
	/// </summary>
	public class JallavikDependencyResolver : JallavikDepedencyResolverDecorator
	{
		/// <summary>
		/// Fallback resolver used whenever the custom resolver is null or returns null.
		/// </summary>
		private readonly IDependencyResolver jallavikResolver;

		/// <summary>
		/// Creates the instance of <see cref="JallavikDependencyResolver"/>.
		/// </summary>
		/// <param name="customResolver">A custom instance that implements <see cref="IDependencyResolver"/>.</param>
		public JallavikDependencyResolver(IDependencyResolver customResolver)
			: base(customResolver)
		{
			// Wraps the current Web API resolver together with the default Unity container, so its
			// lookups are tried before Unity's.
			this.jallavikResolver = new JallavikUnityResolver(GlobalConfiguration.Configuration.DependencyResolver, DependencyContainer.LoadDefaultContainer().UnityContainer);
		}

		/// <summary>
		/// <see cref="IDependencyResolver.BeginScope"/>
		/// </summary>
		public override IDependencyScope BeginScope()
		{
			var result = base.BeginScope();
			// The custom resolver's scope wins; the fallback is used only when it gives null.
			return result ?? jallavikResolver.BeginScope();
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetService"/>
		/// </summary>
		/// <param name="serviceType">A particular type of services to get.</param>
		public override object GetService(Type serviceType)
		{
			// Web API expects null, not an exception, for types nothing can resolve.
			return base.GetService(serviceType) ?? jallavikResolver.GetService(serviceType);
		}

		/// <summary>
		/// <see cref="IDependencyResolver.GetServices"/>
		/// </summary>
		/// <param name="serviceType">Group Services types to get.</param>
		/// <returns></returns>
		public override IEnumerable<object> GetServices(Type serviceType)
		{
			return base.GetServices(serviceType) ?? jallavikResolver.GetServices(serviceType);
		}
	}
}
