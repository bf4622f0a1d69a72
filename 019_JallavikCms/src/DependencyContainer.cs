using System;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Text;
using System.Web.Http;
using Jallavik.Cms.BusinessObjects;
using Jallavik.Cms.Common;
using Jallavik.Cms.DependencyResolution;
using Jallavik.Cms.Instrumentation;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;

namespace Jallavik.Cms
{
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.User;

    /// <summary>
    /// A strategy container which expands upon the basic functionality of Unity.
    /// </summary>
    /// <suppressMessage target= "Microsoft.Design"/>
    public class DependencyContainer
    {
        #region Private Unity Container Initializer

        /// <summary>
        /// Create a new Strategy Container for the object factory framework.
        /// </summary>
        private DependencyContainer()
        {
            // Create a new unity container for this instance.
            _unityContainer = new UnityContainer();

            // Set the global configuration to the Unity resolver, wrappered around the 
            // previous resolver, if one was provided (ex. for testing)
            GlobalConfiguration.Configuration.DependencyResolver = 
                new JallavikUnityResolver(GlobalConfiguration.Configuration.DependencyResolver, _unityContainer);
        }

        #endregion

        /// <summary>
        /// Unity Configuration Section Helper
        /// </summary>
        private static UnityConfigurationSection 
            UnityConfigurationSection {get{return (UnityConfigurationSection)ConfigurationManager.GetSection("jallavik.framework.services/unity");}
        }

        /// <summary>
        /// Framework Configuration Section Helper
        /// </summary>
        private static FrameworkConfigurationSection 
			FrameworkConfigurationSection { get { return (FrameworkConfigurationSection)ConfigurationManager.GetSection("jallavik.framework.services/framework"); } }

        /// <summary>
        /// Creates an inner nested stratgey container using the child container properties.
        /// </summary>
        /// <returns>A strategy container with all the child strategies loaded.</returns>
        public static DependencyContainer LoadChildContainer()
        {
            // This reads ChildContainer without a null check, so a missing framework section
            // throws here.
            var container = new DependencyContainer();
            container.InitializeDefaultTypeMappings(UnityConfigurationSection, FrameworkConfigurationSection.ChildContainer);
            return container;
        }

        /// <summary>
        /// Created a strategy container using the default (outter) container.
        /// </summary>
        /// <returns>A strategy container with all the default strategies container.</returns>
        public static DependencyContainer LoadDefaultContainer()
        {
            var container = new DependencyContainer();
            // Without a framework section the container is returned with no mappings and without
            // the IRequestInformationManager registration.
            if (FrameworkConfigurationSection != null)
            {
                // Load the Inner Container first if it is set
                if (!string.IsNullOrEmpty(FrameworkConfigurationSection.ChildContainer))
                {
                    // With a child name set, the child container is configured first and the
                    // default container is then applied on top of it.
                    container.InitializeDefaultTypeMappings(UnityConfigurationSection, FrameworkConfigurationSection.ChildContainer, FrameworkConfigurationSection.DefaultContainer);
                }
                else
                {
                    container.InitializeDefaultTypeMappings(UnityConfigurationSection, FrameworkConfigurationSection.DefaultContainer, FrameworkConfigurationSection.ChildContainer);
                }
            }
            return container;
        }

        /// <summary>
        /// Create new unity configurations based on the default container being loaded.
        /// </summary>
        /// <param name="containerName">Name of the container.</param>
        /// <returns>A strategy container with all the named strategies container.</returns>
        public static DependencyContainer LoadContainer(string containerName)
        {
            var container = new DependencyContainer();

            container.InitializeDefaultTypeMappings(UnityConfigurationSection, containerName);

            return container;
        }

        /// <summary>
        /// Initializes the type mappings of the container from the unity configuration section.
        /// </summary>
        /// <param name="unitySection">The unity configuration section.</param>
        /// <param name="containerName">Name of the container to configure.</param>
        /// <param name="childContainer">Name of the child container to configure afterwards.</param>
        protected virtual void InitializeDefaultTypeMappings(UnityConfigurationSection unitySection, string containerName, string childContainer = "")
        {
            // A FileLoadException is handled separately because mapped assemblies can be missing
            // while installing; every other failure is wrapped in a CmsException.
            try
            {
                // If the containerName is not null or empty, get that container, otherwise get the default container
                if (!string.IsNullOrEmpty(containerName))
                {
                    unitySection.Configure(_unityContainer, containerName);
                }
                else
                {
                    unitySection.Configure(_unityContainer);
                }

                // If there is a child container, create the inner container and add those configurations to the container
                if (!string.IsNullOrEmpty(childContainer))
                {
                    // creat the inner container
                    _unityContainer.CreateChildContainer();
                    // add the child configurations to the container
                    unitySection.Configure(_unityContainer, childContainer);
                }

                // the following task is laying the groundwork for a more decoupled, dependency injection based
                // architecture. in order to do this, we need to break our dependency on the static 
                // RequestInformationFactory wherever possible (basically everywhere)
                // this registration allows us to inject IRequestInformationManager wherever we would normally
                // create a new RequestInformation object (ex. the constructor of a class) today
                // the IRequestInformationManager can then be used to retrieve the most up-to-date 
                // RequestInformation, however it (or some caller) deems necessary
                _unityContainer.RegisterType<IRequestInformationManager, RequestInformationManager>();
            }
            catch (FileLoadException)
            {
                // this fails during install because the assembly doesn't exist yet for instance to be
                // resolved into. so, let's do some cursory, light-handed type sanity checking now, 
                // and perform the ui/service unity conventions tests later in the process
                ValidateConfiguration(unitySection);
           }
            catch (Exception ex)
            {
                throw new CmsException(string.Format("Can not initialize the jallavik.framework.services section."), ex);
            }
        }

        private void ValidateConfiguration(UnityConfigurationSection section)
        {
            var errors = new StringBuilder();
            foreach (AliasElement each in section.TypeAliases)
            {
                VerifyAvailableType(each.TypeName, errors);
            }
            if (errors.Length > 0)
            {
                throw new CmsException(errors.ToString());
            }
        }

        private void VerifyAvailableType(string typeName, StringBuilder errors)
        {
            // Type.GetType returns null rather than throwing, so each missing type is added to the
            // list and the check moves on to the next.
            var type = Type.GetType(typeName);
            if (null == type) errors.Append(string.Format("Can not find the type {0}.\n\t", typeName));
        }

		/// <summary>
		/// Gets a mapped object from the container, using the supplied requestInformation when instantiating it.
		/// </summary>
		/// <typeparam name="T">A generic type.</typeparam>
		/// <param name="ekRef">A <see cref="RequestInformation">RequestInformation</see> object.</param>
		/// <returns>Returns an instantiated object.
		/// </returns>
		public T Get<T>(EkRequestInformation ekRef)
		{
			// The override applies only to a constructor parameter named "requestInformation" on T
			// itself, not to its dependencies.
			var obj = _unityContainer.Resolve<T>(
				new ParameterOverrides { { "requestInformation", ekRef } }.OnType<T>());

			// Any resolved ICmsObject has its RequestInformation replaced with the provider's
			// current value, except users and currencies.
			var cmsObj = obj as ICmsObject;
			if (cmsObj != null && !(cmsObj is IUser) && !(cmsObj is ICurrency)) // these will dead-loop soon so special case them for now.
			{
				cmsObj.RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
			}

			return obj;
		}

		/// <summary>
		/// Gets a mapped object from the container.
		/// </summary>
		/// <typeparam name="T">A generic type.</typeparam>
		/// <returns>Returns an instantiated object.
		/// </returns>
		public T Get<T>()
		{
			var obj = _unityContainer.Resolve<T>();

			var cmsObj = obj as ICmsObject;
			if (cmsObj != null && !(cmsObj is IUser) && !(cmsObj is ICurrency)) // these will dead-loop soon so special case them for now.
			{
				cmsObj.RequestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
			}

			return obj;
		}

        public T Get<T>(Type type)
        {
            return (T)_unityContainer.Resolve(type);
        }

        /// <summary>
        /// This method is used to register types with the type mapper.
        /// Please Note, if you want to Override the Existing Type Mapping, 
        /// we currently do no support this, instead use the App.Config configuration
        /// to map your new type to the existing mapping.
        /// </summary>
        /// <param name="fullTypeName">The assembly qualified name of the type to instantiate and register.</param>
        public void Register(string fullTypeName)
        {
            // Needs an assembly-qualified name with a comma; for "A.B, Asm" the class name is
            // "A.B". Without a comma Substring throws.
            string className = fullTypeName.Substring(0, fullTypeName.IndexOf(",")).Trim();
            object instance = Type.GetType(fullTypeName, true).Assembly.CreateInstance(className);
            // A per-thread lifetime means the instance is only returned on the thread that
            // registered it.
            _unityContainer.RegisterInstance(instance.GetType(), null, instance, new PerThreadLifetimeManager());
        }

        public void Register(Type fromType, Type toType)
        {
            _unityContainer.RegisterType(fromType, toType);
        }

        public bool IsRegistered(Type type)
        {
            return _unityContainer.IsRegistered(type);
        }

        /// <summary>
        /// If this type is already registered, return the mapped type.
        /// Returns null if not.
        /// </summary>
        public Type GetMappedType(Type fromType)
        {
            Type result = null;

            if (_unityContainer.IsRegistered(fromType))
            {
                // If a type has several registrations, only the first mapping found is returned.
                var types = _unityContainer.Registrations.Where(cr => cr.RegisteredType == fromType);
                result = types.Count() > 0 ? types.First().MappedToType : null;
            }

            return result;
        }

        public IUnityContainer UnityContainer {get{return _unityContainer;}}

        #region Private Fields

        private IUnityContainer _unityContainer;
        private string _sectionName;

        #endregion
    }
}
