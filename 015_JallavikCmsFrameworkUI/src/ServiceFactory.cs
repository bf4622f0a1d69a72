/*
 * Wraps a Unity container loaded from the ui.unity configuration section and exposes it through a
 * static factory that resolves service interfaces. The IsWorkareaSearch app setting is read on
 * every access to pick one of two lazily built containers. When the setting parses as true, the
 * workarea container also applies the named WorkareaSearchContainer configuration on top of the
 * default one. Three services are cached in static fields after their first resolution; the other
 * factory methods resolve on each call, and controllers are built directly with new.
 */
using System;
using System.Configuration;
using System.IO;
using System.Text;
using Jallavik.Cms.Interfaces.UI;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Framework.UI.Settings.Registration;
using Jallavik.Cms.Interfaces;
using Microsoft.Practices.Unity;
using Microsoft.Practices.Unity.Configuration;

namespace Jallavik.Cms.Framework.UI
{
    /// <summary>
    /// get an instance of a given service
    /// </summary>
    public class DependencyContainer
    {
        private IUnityContainer _unityContainer;
        private string _sectionName;

        /// <summary>
        /// Configuration is applied during construction, so a bad section surfaces as an exception
        /// from this constructor.
        /// </summary>
        public DependencyContainer(string sectionName)
        {
            _unityContainer = new UnityContainer();
            _sectionName = sectionName;
            InitializeDefaultTypeMappings(_unityContainer, _sectionName);
        }

        /// <summary>
        /// Applies the default container configuration first. If IsWorkareaSearch parses as true
        /// and the section defines a WorkareaSearchContainer, that named container is then layered
        /// over the defaults. A setting that is absent or not a boolean leaves only the default
        /// mappings.
        /// </summary>
        protected virtual void InitializeDefaultTypeMappings(IUnityContainer unityContainer, string sectionName)
        {
            // The cast yields null if the section doesn't exist; the Configure call below then
            // throws NullReferenceException, which the general catch wraps.
            UnityConfigurationSection uc = (UnityConfigurationSection)ConfigurationManager.GetSection(sectionName);

            try
            {
                bool isWorkareaSearch = false;
                uc.Configure(unityContainer);
                if (ConfigurationManager.AppSettings["IsWorkareaSearch"] != null && Boolean.TryParse(ConfigurationManager.AppSettings["IsWorkareaSearch"].ToString(), out isWorkareaSearch))
                {
                    if (isWorkareaSearch && uc.Containers["WorkareaSearchContainer"] != null)
                    {
                        uc.Configure(unityContainer, "WorkareaSearchContainer");
                    }
                    
                }
            }
            catch (FileLoadException)
            {
                // A FileLoadException from loading a mapped assembly is turned into a validation
                // pass that lists each registration type name that can't be resolved.
                ValidateConfiguration(uc);
            }
            catch (Exception ex)
            {
                // Any other failure is rethrown wrapped, naming the section and including the
                // original exception text.
                throw new Exception(string.Format("Can not initialize the {0} section." + ex.ToString(), sectionName), ex);
            }
        }

        /// <summary>
        /// Checks both the registered type and its mapped type for every registration in every
        /// container. All failures are collected before a single exception is thrown with the full
        /// list.
        /// </summary>
        private void ValidateConfiguration(UnityConfigurationSection section)
        {
            StringBuilder errors = new StringBuilder();

            foreach (ContainerElement containerElement in section.Containers)
            {
                foreach (RegisterElement registerElement in containerElement.Registrations)
                {
                    this.VerifyAvailableType(registerElement.TypeName, errors);
                    this.VerifyAvailableType(registerElement.MapToName, errors);
                }
            }

            if (errors.Length > 0)
            {
                throw new Exception(errors.ToString());
            }
        }

        private void VerifyAvailableType(string typeName, StringBuilder errors)
        {
            // Type.GetType returns null here rather than throwing, so a missing type is recorded
            // and the scan continues.
            if (null == Type.GetType(typeName))
            {
                errors.Append(string.Format("Can not find the type {0}.\n\t", typeName));
            }
        }

        private void VerifyAvailableType(string typeName, string assemblyName, StringBuilder errors)
        {
            try
            {
                Activator.CreateInstance(assemblyName, typeName);
            }
            catch
            {
                errors.Append(string.Format("Can not find the type {0} into the assembly {1}.\n\t", typeName, assemblyName));
            }
        }

        public T Get<T>()
        {
            var t = _unityContainer.Resolve<T>();
            return (T)t;
        }

        /// <summary>
        /// Resolves by runtime Type and returns null when the resolved object isn't a T, instead of
        /// throwing a cast exception.
        /// </summary>
        public T Get<T>(Type type) where T : class
        {
            return _unityContainer.Resolve(type) as T;
        }

        /// <summary>
        /// Expects an assembly-qualified name: for example, "Ns.Widget, Widgets" yields typeName
        /// "Ns.Widget", which is then created from the assembly that Type.GetType loads. A name
        /// without a comma makes IndexOf return -1, and Substring throws. An unloadable type throws
        /// from GetType because throwOnError is true.
        /// </summary>
        public void Register(String fullTypeName)
        {
            //extract the base name from the full name for registration purposes.
            String typeName = fullTypeName.Substring(0, fullTypeName.IndexOf(",")).Trim();
            Object instance = Type.GetType(fullTypeName, true).Assembly.CreateInstance(typeName);

            // The created instance is registered under its own concrete type, not an interface,
            // with a per-thread lifetime manager.
            _unityContainer.RegisterInstance(instance.GetType(), null, instance, new PerThreadLifetimeManager());
        }
    }

    /// <summary>
    /// Creates service instances
    /// </summary>
    public static class ServiceFactory
    {
        /// <summary>
        /// Both containers are built from this one section; what separates them is the workarea
        /// setting read inside InitializeDefaultTypeMappings.
        /// </summary>
        private const string SectionName = "ui.unity";

        private static readonly object _siteContainerLock = new object();
        private static readonly object _workareaContainerLock = new object();
        private static DependencyContainer _siteContainer;
        private static DependencyContainer _workareaContainer;
        private static ICmsContextService _cmsContext = null;
        private static IPageBuilderContextService _pageBuilderContextService = null;
        private static IUiConfigurationService _UiConfigurationService;

        /// <summary>
        /// Double-checked locking builds each container at most once, and each container has its
        /// own lock so building one doesn't block the other. Because the setting is re-read on
        /// every call, changing it at runtime switches which container later calls use. Services
        /// already cached below keep the instance they were first given.
        /// </summary>
        private static DependencyContainer Container
        {
            get
            {
                bool isWorkareaSearch = false;
                if (ConfigurationManager.AppSettings["IsWorkareaSearch"] != null)
                {
                    // A value that fails to parse leaves isWorkareaSearch false, which selects the
                    // site container.
                    Boolean.TryParse(ConfigurationManager.AppSettings["IsWorkareaSearch"].ToString(), out isWorkareaSearch);
                }
                if (!isWorkareaSearch && _siteContainer == null)
                {
                    lock (_siteContainerLock)
                    {
                        if (_siteContainer == null)
                        {
                            _siteContainer = new DependencyContainer(SectionName);
                        }

                    }
                }
                else if (isWorkareaSearch && _workareaContainer == null)
                {
                    lock (_workareaContainerLock)
                    {
                        if (_workareaContainer == null)
                        {
                            _workareaContainer = new DependencyContainer(SectionName);
                        }
                    }
                }
                if(!isWorkareaSearch)
                {
                    return _siteContainer;
                }
                else
                {
                    return _workareaContainer;
                }
            }
        }

        /// <summary>
        /// Create a service instance of a given type as declared in an application configuration file
        /// </summary>
        /// <returns>cms context service instance if the service have been configured this way</returns>
        
        public static ICmsContextService CreateCmsContextService()
        {
            // The first resolved instance is kept in a static field and returned from then on,
            // whichever container later calls would select.
            if (null == _cmsContext)
            {
               _cmsContext = Container.Get<ICmsContextService>();
            }
            return _cmsContext;
        }

        public static IPageBuilderContextService CreatePageBuilderContextService()
        {
            // Same lazy caching as the CMS context service, written as a null-coalescing
            // assignment.
            return _pageBuilderContextService ?? (_pageBuilderContextService = Container.Get<IPageBuilderContextService>());
        }

        public static IUserContextService CreateUserContextService()
        {
            // Not cached: the lifetime of the returned object depends on how the type is
            // registered in configuration.
            return Container.Get<IUserContextService>();
        }

        public static ICacheService CreateCacheService()
        {
            return Container.Get<ICacheService>();
        }

        public static ISearchService CreateSearchService()
        {
            return Container.Get<ISearchService>();
        }

        public static ISearchServiceStrategy CreateSearchServiceStrategy()
        {
            return Container.Get<ISearchServiceStrategy>();
        }

        public static IFacetsService CreateFacetsService()
        {
            return Container.Get<IFacetsService>();
        }

        /// <summary>
        /// Controllers are created with new rather than through the container, so configuration
        /// can't substitute them.
        /// </summary>
        public static ISearchController CreateSearchController(ISearchService service, IFacetsService facetsService, SearchModel model)
        {
            return new InternalSearchController(service, facetsService, model);
        }

        public static IUserSearchService CreateUserSearchService()
        {
            return Container.Get<IUserSearchService>();
        }

        public static IUserSearchController CreateUserSearchController(IUserSearchService service, UserSearchModel model)
        {
            return new InternalUserSearchController(service, model);
        }

        public static IProductSearchService CreateProductSearchService()
        {
            return Container.Get<IProductSearchService>();
        }

        public static IProductSearchController CreateProductSearchController(IProductSearchService service, ProductSearchModel model)
        {
            return new InternalProductSearchController(service, model);
        }

        public static ILocalizationContextService CreateLocalizationContextService()
        {
            return Container.Get<ILocalizationContextService>();
        }

        public static IUiConfigurationService CreateUiConfigurationService()
        {
            // Cached after first resolution, like the CMS context service.
            if (null == _UiConfigurationService)
            {
                _UiConfigurationService = Container.Get<IUiConfigurationService>();
            }

            return _UiConfigurationService;
        }

        public static IRegistrationService CreateRegistrationService()
        {
            return Container.Get<IRegistrationService>();
        }

        public static IDatepicker GetDatepicker()
        {
            // throwOnError true makes a missing assembly or type fail here with an exception
            // rather than a null. Activator.CreateInstance then needs a public parameterless
            // constructor.
            Type type = Type.GetType("Jallavik.Cms.Framework.UI.Controls.ZenteTo.Datepicker, Jallavik.Cms.Framework.UI.Controls.ZenteTo", true);
            return (IDatepicker)Activator.CreateInstance(type);
        }
        
        public static T Get<T>()
        {
                        return Container.Get<T>();
        }

        public static T Get<T>(Type type) where T : class
        {
            return Container.Get<T>(type);
        }

        internal static void Register(String fullTypeName)
        {
            // Registration goes into whichever container the current setting selects.
            Container.Register(fullTypeName);
        }
    }
}
