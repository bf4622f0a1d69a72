/*
 * Resolves the validation components from a cache service so they are shared at application level.
 * GetFactory looks up a factory under a fixed key and, if none is stored, builds one with the
 * replaceable CreateValidationFactory Func and stores it. Each component property then looks in
 * its backing field, then in the cache under a key from MakeCacheId, then calls a static Create
 * Func and caches the result. Creating a rule manager, page validation manager or rule aggregator
 * also assigns their collaborators by reading the other properties, so the first read of
 * IRuleManager can build the whole set. One static lock guards every lookup and replacement.
 */
using System;

namespace Jallavik.Cms.Framework.UI.Controls.ZenteTo.Core.Validation
{
    /// <summary>
    /// The class for creating instances of implementations of the IValidationFactory interface. The default is an instance of the ValidationFactory class.
    /// </summary>
    public class ValidationFactory : IValidationFactory
    {
        /// <summary>
        /// Key for the factory itself in the cache, and the prefix MakeCacheId puts in front of
        /// every component suffix, so component keys share one namespace.
        /// </summary>
        private const string VALIDATION_FACTORY_ID = "JALLAVIK_FRAMEWORK_UI_VALIDATION_FACTORY";
        /// <summary>
        /// Each suffix names one component slot; MakeCacheId joins it to the factory ID with an
        /// underscore to form that component's cache key.
        /// </summary>
        private const string RULE_MANAGER_SUFFIX = "RULE_MANAGER";
        private const string PAGE_VALIDATION_MANAGER_SUFFIX = "PAGE_VALIDATION_MANAGER";
        private const string PAGE_RULE_TRANSFORMER_SUFFIX = "PAGE_RULE_TRANSFORMER";
        private const string VALIDATION_PACKAGE_RESOLVER_SUFFIX = "VALIDATION_PACKAGE_RESOLVER";
        private const string RULE_TO_JSON_TRANSLATOR_SUFFIX = "RULE_TO_JSON_TRANSLATOR";
        private const string RULE_AGGREGATOR_SUFFIX = "RULE_AGGREGATOR";
        private const string CLIENT_DEPENDENCY_SERVICE_SUFFIX = "CLIENT_DEPENDENCY_SERVICE";
        /// <summary>
        /// May hold null when the public constructor received null; the ICacheService property
        /// fills it on first read.
        /// </summary>
        private ICacheService _iCacheService;
        private IClientDependencyService _iClientDependencyService;
        /// <summary>
        /// Each component field holds the resolved instance for this factory; null means not yet
        /// resolved, so the getter tries the cache and then the matching Create Func.
        /// </summary>
        private IRuleManager _iRuleManager;
        private IPageValidationManager _iPageValidationManager;
        private IPageRuleTransformer _iPageRuleTransformer;
        private IValidationPackageResolver _iValidationPackageResolver;
        private IRuleToJsonTranslator _iRuleToJsonTranslator;
        private IRuleAggregator _iRuleAggregator;

        /// <summary>
        /// Null until CreateValidationFactory is first read or set; the getter then installs the
        /// default.
        /// </summary>
        private static Func<ICacheService, IValidationFactory> _createValidationFactory;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IValidationFactory interface.
        /// </summary>
        public static Func<ICacheService, IValidationFactory> CreateValidationFactory
        {
            // The field is read once into a local, so the Func that was null-checked is the one
            // returned even if the field is reassigned meanwhile.
            get
            {
                Func<ICacheService, IValidationFactory> retVal = _createValidationFactory;
                if (null == retVal)
                {
                    // Default: a plain ValidationFactory bound to whatever cache service
                    // GetFactory passes in.
                    retVal = (iCacheService) => { return new ValidationFactory(iCacheService); };
                    _createValidationFactory = retVal;
                }

                return retVal;
            }

            // Only affects factories built after this point; a factory already in the cache is
            // reused by GetFactory without calling this Func. Assigning null makes the next read
            // install the default again.
            set
            {
                _createValidationFactory = value;
            }
        }
        
        /// <summary>
        /// Backing store for CreateRuleManager; null until first read or set.
        /// </summary>
        private static Func<IRuleManager> _createRuleManager;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IRuleManager interface.
        /// </summary>
        public static Func<IRuleManager> CreateRuleManager
        {
            // Same lazy-default pattern as CreateValidationFactory, defaulting to a new
            // RuleManager. It is called only when IRuleManager finds the slot empty in both the
            // field and the cache.
            get
            {
                Func<IRuleManager> retVal = _createRuleManager;
                if (null == retVal)
                {
                    retVal = () => { return new RuleManager(); };
                    _createRuleManager = retVal;
                }

                return retVal;
            }

            set
            {
                _createRuleManager = value;
            }
        }

        /// <summary>
        /// Backing store for CreatePageValidationManager; null until first read or set.
        /// </summary>
        private static Func<IPageValidationManager> _createPageValidationManager;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IPageValidationManager interface.
        /// </summary>
        public static Func<IPageValidationManager> CreatePageValidationManager
        {
            // Lazy default creating a PageValidationManager; consulted only when the
            // IPageValidationManager getter finds nothing in the field or cache.
            get
            {
                Func<IPageValidationManager> retVal = _createPageValidationManager;
                if (null == retVal)
                {
                    retVal = () => { return new PageValidationManager(); };
                    _createPageValidationManager = retVal;
                }

                return retVal;
            }

            set
            {
                _createPageValidationManager = value;
            }
        }

        /// <summary>
        /// Backing store for CreatePageRuleTransformer; null until first read or set.
        /// </summary>
        private static Func<IPageRuleTransformer> _createPageRuleTransformer;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IPageRuleTransformer interface.
        /// </summary>
        public static Func<IPageRuleTransformer> CreatePageRuleTransformer
        {
            // Lazy default creating a PageRuleTransformer; consulted only when the
            // IPageRuleTransformer getter finds nothing in the field or cache.
            get
            {
                Func<IPageRuleTransformer> retVal = _createPageRuleTransformer;
                if (null == retVal)
                {
                    retVal = () => { return new PageRuleTransformer(); };
                    _createPageRuleTransformer = retVal;
                }

                return retVal;
            }

            set
            {
                _createPageRuleTransformer = value;
            }
        }

        /// <summary>
        /// Backing store for CreateValidationPackageResolver; null until first read or set.
        /// </summary>
        private static Func<IValidationPackageResolver> _createValidationPackageResolver;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IValidationPackageResolver interface.
        /// </summary>
        public static Func<IValidationPackageResolver> CreateValidationPackageResolver
        {
            // Lazy default creating a ValidationPackageResolver; consulted only when the
            // IValidationPackageResolver getter finds nothing in the field or cache.
            get
            {
                Func<IValidationPackageResolver> retVal = _createValidationPackageResolver;
                if (null == retVal)
                {
                    retVal = () => { return new ValidationPackageResolver(); };
                    _createValidationPackageResolver = retVal;
                }

                return retVal;
            }

            set
            {
                _createValidationPackageResolver = value;
            }
        }

        /// <summary>
        /// Backing store for CreateRuleToJsonTranslator; null until first read or set.
        /// </summary>
        private static Func<IRuleToJsonTranslator> _createRuleToJsonTranslator;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IRuleToJsonTranslator interface.
        /// </summary>
        public static Func<IRuleToJsonTranslator> CreateRuleToJsonTranslator
        {
            // Lazy default creating a RuleToJsonTranslator; consulted only when the
            // IRuleToJsonTranslator getter finds nothing in the field or cache.
            get
            {
                Func<IRuleToJsonTranslator> retVal = _createRuleToJsonTranslator;
                if (null == retVal)
                {
                    retVal = () => { return new RuleToJsonTranslator(); };
                    _createRuleToJsonTranslator = retVal;
                }

                return retVal;
            }

            set
            {
                _createRuleToJsonTranslator = value;
            }
        }

        /// <summary>
        /// Backing store for CreateRuleAggregator; null until first read or set.
        /// </summary>
        private static Func<IRuleAggregator> _createRuleAggregator;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IRuleAggregator interface.
        /// </summary>
        public static Func<IRuleAggregator> CreateRuleAggregator
        {
            // Lazy default creating a RuleAggregator; consulted only when the IRuleAggregator
            // getter finds nothing in the field or cache.
            get
            {
                Func<IRuleAggregator> retVal = _createRuleAggregator;
                if (null == retVal)
                {
                    retVal = () => { return new RuleAggregator(); };
                    _createRuleAggregator = retVal;
                }

                return retVal;
            }

            set
            {
                _createRuleAggregator = value;
            }
        }

        /// <summary>
        /// Backing store for CreateClientDependencyService; null until first read or set.
        /// </summary>
        private static Func<IClientDependencyService> _createClientDependencyService;

        /// <summary>
        /// The Func that creates default instances of objects that implement the IClientDependencyService interface.
        /// </summary>
        public static Func<IClientDependencyService> CreateClientDependencyService
        {
            // Lazy default creating a ClientDependencyService; consulted only when the
            // IClientDependencyService getter finds nothing in the field or cache.
            get
            {
                Func<IClientDependencyService> retVal = _createClientDependencyService;
                if (null == retVal)
                {
                    retVal = () => { return new ClientDependencyService(); };
                    _createClientDependencyService = retVal;
                }

                return retVal;
            }

            set
            {
                _createClientDependencyService = value;
            }
        }

        /// <summary>
        /// Private, so outside code cannot build a factory without an ICacheService argument.
        /// </summary>
        private ValidationFactory() { }

        /// <summary>
        /// Trivial constructor for IValidationFactory implementations.
        /// </summary>
        /// <param name="iCacheService">The ICacheService to use to initialize internal properties (if null, one will be created using ServiceFactory.CreateCacheService()).</param>
        public ValidationFactory(ICacheService iCacheService)
        {
            // Null is accepted here; the ICacheService property replaces it with a ServiceFactory
            // cache service the first time it is read.
            _iCacheService = iCacheService;
        }

        /// <summary>
        /// The ICacheService used for this ValidationFactory. This object is used to initialize internal properties that are objects.
        /// </summary>
        public ICacheService ICacheService
        {
            get
            {
                // The first read with an empty field creates a cache service and keeps it, so
                // later reads return that same instance; setting null makes the next read create
                // another one.
                return _iCacheService ?? (_iCacheService = ServiceFactory.CreateCacheService());
            }
            set
            {
                _iCacheService = value;
            }
        }

        /// <summary>
        /// Static, so one lock is shared by every ValidationFactory instance, by GetFactory and by
        /// SetFactory.
        /// </summary>
        private static readonly Object threadlock = new Object();

        /// <summary>
        /// Gets a IValidationFactory that is cached using the default ICacheService plugin. If one was not previously cached, one is created using the ValidationFactory.CreateValidationFactory Func.
        /// </summary>
        public static IValidationFactory GetFactory()
        {
            // Each call asks ServiceFactory for a cache service; the same factory comes back on
            // later calls only if those services see the same application-level entry under the
            // fixed key.
            return GetFactory(ServiceFactory.CreateCacheService());
        }

        /// <summary>
        /// Gets a IValidationFactory that is cached using the supplied ICacheService plugin. If one was not previously cached, one is created using the ValidationFactory.CreateValidationFactory Func.
        /// </summary>
        /// <param name="iCacheService">The ICacheService plugin to use in call to created ValidationFactory.</param>
        public static IValidationFactory GetFactory(ICacheService iCacheService)
        {
            IValidationFactory retVal;

            // Holding the lock over lookup, creation and store means two callers meeting an empty
            // cache cannot each create and store their own factory.
            lock (threadlock)
            {
                retVal = iCacheService.Get<IValidationFactory>(ValidationFactory.VALIDATION_FACTORY_ID, CacheLifetime.AppLevel);

                if (null == retVal)
                {
                    // The new factory receives the cache service that was just queried, so its
                    // component keys are read from and written to that same cache.
                    retVal = ValidationFactory.CreateValidationFactory(iCacheService);

                    iCacheService.Set<IValidationFactory>(ValidationFactory.VALIDATION_FACTORY_ID, retVal, CacheLifetime.AppLevel);
                }
            }

            return retVal;
        }

        /// <summary>
        /// Sets the cached IValidationFactory with the default ICacheService plugin.
        /// </summary>
        /// <param name="factory">The IValidationFactory implementation to use.</param>
        public static void SetFactory(IValidationFactory factory)
        {
            // Delegates to the overload using a cache service obtained from ServiceFactory.
            SetFactory(factory, ServiceFactory.CreateCacheService());
        }

        /// <summary>
        /// Sets the cached IValidationFactory with the supplied ICacheService plugin.
        /// </summary>
        /// <param name="factory">The IValidationFactory implementation to use.</param>
        /// <param name="iCacheService">The ICacheService plugin to use.</param>
        public static void SetFactory(IValidationFactory factory, ICacheService iCacheService)
        {
            lock (threadlock)
            {
                // Overwrites the application-level entry, so later GetFactory calls return this
                // factory; code already holding the previous factory keeps using it.
                iCacheService.Set<IValidationFactory>(ValidationFactory.VALIDATION_FACTORY_ID, factory, CacheLifetime.AppLevel);
            }
        }
        
        /// <summary>
        /// Gets or sets the cached IRuleManager
        /// </summary>
        public IRuleManager IRuleManager
        {
            get
            {
                // Set only when this call created a new manager; a manager found in the field or
                // the cache is returned as it is, without its collaborators being assigned again.
                bool fCreateDependencies = false;

                lock (threadlock)
                {
                    if (null == _iRuleManager)
                    {
                        // The field is empty, for example in a newly built factory, so a manager
                        // cached earlier under the same key is picked up before creating one.
                        _iRuleManager = this.ICacheService.Get<IRuleManager>(this.MakeCacheId(ValidationFactory.RULE_MANAGER_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iRuleManager)
                        {
                            // Only reached when neither the field nor the cache has a manager; the
                            // new one is cached right away so other factories on the same cache
                            // share it.
                            _iRuleManager = ValidationFactory.CreateRuleManager();

                            this.ICacheService.Set<IRuleManager>(this.MakeCacheId(ValidationFactory.RULE_MANAGER_SUFFIX), _iRuleManager, CacheLifetime.AppLevel);

                            fCreateDependencies = true;
                        }
                    }
                }

                // Collaborators are assigned after the lock is released; each of these getters
                // takes the lock again and may itself create and cache its instance, so the first
                // read here builds the page validation manager, transformer, resolver, aggregator,
                // translator and client dependency service as needed.
                if (true == fCreateDependencies)
                {
                    // Reading IPageValidationManager may in turn assign its own transformer and
                    // resolver.
                    _iRuleManager.IPageValidationManager = this.IPageValidationManager;
                    _iRuleManager.IRuleAggregator = this.IRuleAggregator;
                    _iRuleManager.IClientDependencyService = this.IClientDependencyService;
                }

                return _iRuleManager;
            }
        
            // A value assigned here gets no collaborators from this factory; a supplied manager
            // must already have what it needs.
            set
            {
                lock (threadlock)
                {
                    _iRuleManager = value;

                    // The old entry is removed first so that assigning null leaves the slot empty;
                    // the next read then creates a fresh manager with CreateRuleManager and
                    // assigns its collaborators.
                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.RULE_MANAGER_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IRuleManager>(this.MakeCacheId(ValidationFactory.RULE_MANAGER_SUFFIX), _iRuleManager, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the cached IPageValidationManager
        /// </summary>
        public IPageValidationManager IPageValidationManager
        {
            get
            {
                // Same resolution as IRuleManager: field, then cache, then
                // CreatePageValidationManager, with collaborators assigned only when this call
                // created the instance.
                bool fCreateDependencies = false;

                lock (threadlock)
                {
                    if (null == _iPageValidationManager)
                    {
                        _iPageValidationManager = this.ICacheService.Get<IPageValidationManager>(this.MakeCacheId(ValidationFactory.PAGE_VALIDATION_MANAGER_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iPageValidationManager)
                        {
                            _iPageValidationManager = ValidationFactory.CreatePageValidationManager();

                            this.ICacheService.Set<IPageValidationManager>(this.MakeCacheId(ValidationFactory.PAGE_VALIDATION_MANAGER_SUFFIX), _iPageValidationManager, CacheLifetime.AppLevel);

                            fCreateDependencies = true;
                        }
                    }
                }

                // Runs outside the lock; the transformer and resolver getters lock on their own
                // and create their instances if missing.
                if (true == fCreateDependencies)
                {
                    _iPageValidationManager.IPageRuleTransformer = this.IPageRuleTransformer;
                    _iPageValidationManager.IValidationPackageResolver = this.IValidationPackageResolver;
                }

                return _iPageValidationManager;
            }
        
            // Replaces the field and the cache entry; null clears both, so the next read creates a
            // new manager. Existing rule managers that already hold the old instance are not
            // updated.
            set
            {
                lock (threadlock)
                {
                    _iPageValidationManager = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.PAGE_VALIDATION_MANAGER_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IPageValidationManager>(this.MakeCacheId(ValidationFactory.PAGE_VALIDATION_MANAGER_SUFFIX), _iPageValidationManager, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the IPageRuleTransformer used by both the IRuleManager and IPageValidationManager
        /// </summary>
        public IPageRuleTransformer IPageRuleTransformer
        {
            // The transformer has no collaborators to assign, so lookup, creation and caching all
            // happen under the lock.
            get
            {
                lock (threadlock)
                {
                    if (null == _iPageRuleTransformer)
                    {
                        _iPageRuleTransformer = this.ICacheService.Get<IPageRuleTransformer>(this.MakeCacheId(ValidationFactory.PAGE_RULE_TRANSFORMER_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iPageRuleTransformer)
                        {
                            _iPageRuleTransformer = ValidationFactory.CreatePageRuleTransformer();

                            this.ICacheService.Set<IPageRuleTransformer>(this.MakeCacheId(ValidationFactory.PAGE_RULE_TRANSFORMER_SUFFIX), _iPageRuleTransformer, CacheLifetime.AppLevel);
                        }
                    }
                }

                return _iPageRuleTransformer;
            }
        
            // Removing before storing means null clears the cached transformer; page validation
            // managers already given the old one keep it.
            set
            {
                lock (threadlock)
                {
                    _iPageRuleTransformer = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.PAGE_RULE_TRANSFORMER_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IPageRuleTransformer>(this.MakeCacheId(ValidationFactory.PAGE_RULE_TRANSFORMER_SUFFIX), _iPageRuleTransformer, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the cached IValidationPackageResolver
        /// </summary>
        public IValidationPackageResolver IValidationPackageResolver
        {
            // Same field, cache, Create Func order as the transformer; nothing further to wire.
            get
            {
                lock (threadlock)
                {
                    if (null == _iValidationPackageResolver)
                    {
                        _iValidationPackageResolver = this.ICacheService.Get<IValidationPackageResolver>(this.MakeCacheId(ValidationFactory.VALIDATION_PACKAGE_RESOLVER_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iValidationPackageResolver)
                        {
                            _iValidationPackageResolver = ValidationFactory.CreateValidationPackageResolver();

                            this.ICacheService.Set<IValidationPackageResolver>(this.MakeCacheId(ValidationFactory.VALIDATION_PACKAGE_RESOLVER_SUFFIX), _iValidationPackageResolver, CacheLifetime.AppLevel);
                        }
                    }
                }

                return _iValidationPackageResolver;
            }
        
            // Null clears both the field and the cache entry, so the next read calls
            // CreateValidationPackageResolver again.
            set
            {
                lock (threadlock)
                {
                    _iValidationPackageResolver = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.VALIDATION_PACKAGE_RESOLVER_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IValidationPackageResolver>(this.MakeCacheId(ValidationFactory.VALIDATION_PACKAGE_RESOLVER_SUFFIX), _iValidationPackageResolver, CacheLifetime.AppLevel);
                    }
                }
            }
        }


        /// <summary>
        /// Gets or sets the cached IRuleToJsonTranslator
        /// </summary>
        public IRuleToJsonTranslator IRuleToJsonTranslator
        {
            // Resolved like the other leaf components; the rule aggregator reads it when a new
            // aggregator is created.
            get
            {
                lock (threadlock)
                {
                    if (null == _iRuleToJsonTranslator)
                    {
                        _iRuleToJsonTranslator = this.ICacheService.Get<IRuleToJsonTranslator>(this.MakeCacheId(ValidationFactory.RULE_TO_JSON_TRANSLATOR_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iRuleToJsonTranslator)
                        {
                            _iRuleToJsonTranslator = ValidationFactory.CreateRuleToJsonTranslator();

                            this.ICacheService.Set<IRuleToJsonTranslator>(this.MakeCacheId(ValidationFactory.RULE_TO_JSON_TRANSLATOR_SUFFIX), _iRuleToJsonTranslator, CacheLifetime.AppLevel);
                        }
                    }
                }

                return _iRuleToJsonTranslator;
            }
        
            // Replacing the translator does not reach aggregators already wired with the old one.
            set
            {
                lock (threadlock)
                {
                    _iRuleToJsonTranslator = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.RULE_TO_JSON_TRANSLATOR_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IRuleToJsonTranslator>(this.MakeCacheId(ValidationFactory.RULE_TO_JSON_TRANSLATOR_SUFFIX), _iRuleToJsonTranslator, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the cached IRuleAggregator
        /// </summary>
        public IRuleAggregator IRuleAggregator
        {
            get
            {
                // Set only when this call created the aggregator, so that only a new instance gets
                // its translator assigned.
                bool fCreateDependencies = false;

                lock (threadlock)
                {
                    if (null == _iRuleAggregator)
                    {
                        _iRuleAggregator = this.ICacheService.Get<IRuleAggregator>(this.MakeCacheId(ValidationFactory.RULE_AGGREGATOR_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iRuleAggregator)
                        {
                            _iRuleAggregator = ValidationFactory.CreateRuleAggregator();

                            this.ICacheService.Set<IRuleAggregator>(this.MakeCacheId(ValidationFactory.RULE_AGGREGATOR_SUFFIX), _iRuleAggregator, CacheLifetime.AppLevel);

                            fCreateDependencies = true;
                        }
                    }
                }

                // Outside the lock; reading IRuleToJsonTranslator may create and cache a
                // translator.
                if (true == fCreateDependencies)
                {
                    _iRuleAggregator.IRuleToJsonTranslator = this.IRuleToJsonTranslator;
                }

                return _iRuleAggregator;
            }
        
            // A supplied aggregator is stored as given, without a translator assigned by this
            // factory; null clears the slot so the next read creates and wires a new one.
            set
            {
                lock (threadlock)
                {
                    _iRuleAggregator = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.RULE_AGGREGATOR_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IRuleAggregator>(this.MakeCacheId(ValidationFactory.RULE_AGGREGATOR_SUFFIX), _iRuleAggregator, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Gets or sets the cached IClientDependencyService
        /// </summary>
        public IClientDependencyService IClientDependencyService
        {
            // Leaf component resolved in field, cache, Create Func order; the rule manager reads
            // it when a new manager is created.
            get
            {
                lock (threadlock)
                {
                    if (null == _iClientDependencyService)
                    {
                        _iClientDependencyService = this.ICacheService.Get<IClientDependencyService>(this.MakeCacheId(ValidationFactory.CLIENT_DEPENDENCY_SERVICE_SUFFIX), CacheLifetime.AppLevel);

                        if (null == _iClientDependencyService)
                        {
                            _iClientDependencyService = ValidationFactory.CreateClientDependencyService();

                            this.ICacheService.Set<IClientDependencyService>(this.MakeCacheId(ValidationFactory.CLIENT_DEPENDENCY_SERVICE_SUFFIX), _iClientDependencyService, CacheLifetime.AppLevel);
                        }
                    }
                }

                return _iClientDependencyService;
            }

            // Null clears the field and the cache entry, so the next read creates a new service;
            // rule managers already holding the old one keep it.
            set
            {
                lock (threadlock)
                {
                    _iClientDependencyService = value;

                    this.ICacheService.Remove(this.MakeCacheId(ValidationFactory.CLIENT_DEPENDENCY_SERVICE_SUFFIX), CacheLifetime.AppLevel);

                    if (null != value)
                    {
                        this.ICacheService.Set<IClientDependencyService>(this.MakeCacheId(ValidationFactory.CLIENT_DEPENDENCY_SERVICE_SUFFIX), _iClientDependencyService, CacheLifetime.AppLevel);
                    }
                }
            }
        }

        /// <summary>
        /// Creates a string that can be used to cache objects created by this interface, to avoid possible conflict with other caching users.
        /// </summary>
        /// <param name="suffix">The suffix to use to create a moderately unique cache key, when combined with the uniqueness provided by the "prefix".</param>
        protected string MakeCacheId(string suffix)
        {
            // Example: the suffix RULE_MANAGER gives
            // JALLAVIK_FRAMEWORK_UI_VALIDATION_FACTORY_RULE_MANAGER.
            return string.Format("{0}_{1}", VALIDATION_FACTORY_ID, suffix);
        }
    }
}
