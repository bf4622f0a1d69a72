namespace Jallavik.Cms
{
    #region Using Directives
    using System;
    using System.Collections.Concurrent;
    using System.Collections.Generic;
    using System.ServiceModel;

    using Jallavik.Cms.Activity;
    using Jallavik.Cms.Analytics;
    using Jallavik.Cms.Analytics.BusinessAnalytics;
    using Jallavik.Cms.Analytics.Providers;
    using Jallavik.Cms.BusinessObjects.Localization;
    using Jallavik.Cms.BusinessObjects.Settings.Registration;
    using Jallavik.Cms.Caching;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Commerce.PaymentMethods;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Common.Calendar;
    using Jallavik.Cms.Community;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Contracts.ContentWorkflow;
    using Jallavik.Cms.Contracts.Packaging;
    using Jallavik.Cms.Core;
    using Jallavik.Cms.Core.CustomProperty;
    using Jallavik.Cms.Device;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Flag;
    using Jallavik.Cms.Localization;
    using Jallavik.Cms.Marketing;
    using Jallavik.Cms.Mobile;
    using Jallavik.Cms.ObjectStrategies;
    using Jallavik.Cms.Organization;
    using Jallavik.Cms.PageBuilder;
    using Jallavik.Cms.Search;
    using Jallavik.Cms.Security;
    using Jallavik.Cms.Settings;
    using Jallavik.Cms.Settings.Authoring;
    using Jallavik.Cms.Settings.DxH;
    using Jallavik.Cms.Settings.Mobile;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.Validation;
    using Jallavik.Cms.ToDo;
    using Jallavik.Cms.UrlAliasing;
    using Jallavik.Cms.User;
    using Jallavik.Cms.Users.Authentication;
    using Jallavik.Cms.Widget;
    using Jallavik.Cms.Widget.Multivariate;

    using Framework.Analytics.BusinessAnalytics;
    using Jallavik.Cms.Notifications;

    using Jallavik.Cms.CampaignManagement;
    using Jallavik.Cms.Content.Targeting;
    #endregion

    /// <summary>
    /// ObjectFactory provides the functionality of instantiating an object 
    /// </summary>
    public class ObjectFactory
    {
        #region Private Member Variables

        #region _container

        /// <summary>
        /// Factory Container
        /// </summary>
        private static DependencyContainer _container;
        #endregion //_container

        #region _objectFactorySection
        /// <summary>
        /// The configuration section defined in web.config
        /// </summary>
        private static ObjectFactorySection _objectFactorySection;
        #endregion //_objectFactorySection

        #region _containerLock
        /// <summary>
        /// Lock for re-entrancy from multiple threads
        /// </summary>
        private static object _containerLock;
        #endregion //_containerLock

        #region _bizObjectsContainer
        /// <summary>
        /// Child dependency container.
        /// </summary>
        private static DependencyContainer _bizObjectsContainer;
        #endregion //_bizObjectsContainer

        #region _isWCF
        /// <summary>
        /// Flag for whether we are using a WCF container
        /// </summary>
        private static bool? _isWCF;
        #endregion
        #endregion //Private Member Variables

        #region Constructor

        #region ObjectFactory
        /// <summary>
        /// Static Initializer for the Object Factory
        /// </summary>
        static ObjectFactory()
        {
            // The lock object has to exist before anything can reach BusinessObjectsContainer. It
            // is created first in the static initializer so the double-checked lock below never
            // locks on null.
            _containerLock = new object();

            // The default container is loaded once, when the type is first used. Every Get* method
            // that goes through Container shares this one instance for the life of the AppDomain.
            // If loading throws here, the type initializer fails and every later use of
            // ObjectFactory throws TypeInitializationException.
            _container = DependencyContainer.LoadDefaultContainer();
        }
        #endregion //ObjectFactory
        #endregion //Constructor

        #region Properties

        #region Container
        /// <summary>
        /// Gets the Factory Container
        /// </summary>
        public static DependencyContainer Container
        {
            // This returns the container built in the static initializer. Registrations made
            // through Register(...) change this shared container, so they affect all later callers
            // in the process.
            get
            {
                return _container;
            }
        }
        #endregion //Container      

        #region ObjectFactorySection
        /// <summary>
        /// Gets tyhe ObjectFactory configuration section.
        /// </summary>
        private static ObjectFactorySection ObjectFactorySection
        {
            get
            {
                // The section is read lazily and without a lock. Two threads may both call
                // GetSection on first use. Both get the section object that ConfigurationManager
                // cached, so the race only repeats a lookup. If the "objectFactory" section is not
                // declared, this stays null and is looked up again on every access.
                if (_objectFactorySection == null)
                {
                    // This is a direct cast rather than "as". If the "objectFactory" section maps
                    // to a different handler type, this throws InvalidCastException instead of
                    // returning null.
                    _objectFactorySection = (ObjectFactorySection)System.Configuration.ConfigurationManager.GetSection("objectFactory");
                }

                return _objectFactorySection;
            }
        }
        #endregion //ObjectFactorySection

        #region BusinessObjectsContainer
        /// <summary>
        /// Gets the child container.
        /// </summary>
        private static DependencyContainer BusinessObjectsContainer
        {
            get
            {
                // This is double-checked locking. The outer test keeps the common path lock-free
                // once the child container exists. The inner test stops a second thread that
                // waited on the lock from loading "BusinessObjects" a second time.
                if (_bizObjectsContainer == null)
                {
                    lock (_containerLock)
                    {
                        // This second null test is required. Without it, every thread that queued
                        // on the lock would load its own child container, and they would overwrite
                        // one another.
                        if (_bizObjectsContainer == null)
                        {
                            // The child container is only loaded on first demand, and only GetUser
                            // reaches it. Processes that never run a WCF operation never load it.
                            _bizObjectsContainer = DependencyContainer.LoadContainer("BusinessObjects");
                        }
                    }
                }

                return _bizObjectsContainer;
            }
        }
        #endregion //BusinessObjectsContainer

        #region IsWCF
        /// <summary>
        /// Gets a value indicating whether the default container is WCF
        /// </summary>
        public static bool UsingWCFContainer
        {
            get
            {
                // The answer is cached only once the framework section has been found. When the
                // section is missing, _isWCF stays unset. The configuration is then read again on
                // every call, and the property keeps returning false.
                if (!_isWCF.HasValue)
                {
                    // This is a direct cast, so a section registered under this path with another
                    // handler type throws InvalidCastException rather than falling back to false.
                    var section = (FrameworkConfigurationSection)System.Configuration.ConfigurationManager.GetSection("jallavik.framework.services/framework");

                    if (section != null)
                    {
                        // Either container being set to "WCF" is enough. The comparison is ordinal
                        // and case-sensitive, so "wcf" or "Wcf" counts as not WCF.
                        _isWCF = section.DefaultContainer == "WCF" || section.ChildContainer == "WCF";
                    }
                }

                // A missing section leaves the nullable unset, and GetValueOrDefault turns that
                // into false.
                return _isWCF.GetValueOrDefault();
            }
        }
        #endregion //IsWCF


        #region IsCmsAuditingEnabled

        /// <summary>
        /// Gets a value indicating whether the Cms Audit Logging is Enabled
        /// </summary>
        public static bool IsCmsAuditingEnabled
        {
            // This is re-read from AppSettings on every access and is not cached.
            // GetJallavikStrategyList asks for it once per audited object type, so a change to the
            // setting takes effect the next time a list is built.
            get
            {
                bool cmsAuditLogging;
                // A missing key returns false straight away, without trying to parse.
                if (System.Configuration.ConfigurationManager.AppSettings["ek_cmsauditlogging"] != null)
                {
                    try
                    {
                        // Boolean.Parse accepts only "True" or "False", ignoring case and
                        // surrounding white space. Values such as "1", "yes" or "on" throw, and
                        // the catch below maps them to false.
                        cmsAuditLogging = Boolean.Parse(System.Configuration.ConfigurationManager.AppSettings["ek_cmsauditlogging"]);
                    }
                    catch
                    {
                        // Any malformed value turns auditing off instead of failing the request
                        // that triggered the check.
                        cmsAuditLogging = false;
                    }
                }
                else
                {
                    return false;
                }

                return cmsAuditLogging;
            }
        }
        #endregion

        #endregion //Properties

        #region Methods

        #region GetContainer

        #region Get<T>(string)
        /// <summary>
        /// Gets the specified type name from the Factory Container
        /// </summary>
        /// <typeparam name="T">The type to instantiate.</typeparam>
        /// <returns>An instance of a Qualified Object Type</returns>
        public static T Get<T>()
        {
            // This always uses the default container. The BusinessObjects child container used by
            // GetUser is not consulted here.
            return Container.Get<T>();
        }
        #endregion //Get<T>(string)

        #region Get<T>(Type)
        /// <summary>
        /// Gets the specified type from the Factory Container
        /// </summary>
        /// <typeparam name="T">The type to instantiate.</typeparam>
        /// <param name="type">Type to cast return value.</param>
        /// <returns>An instance of a Qualified Object Type</returns>
        public static T Get<T>(Type type)
        {
            return Container.Get<T>(type);
        }
        #endregion //Get<T>(Type)

        #region Register(string fullTypeName)
        /// <summary>
        /// Registers the specified full type name.
        /// </summary>
        /// <param name="fullTypeName">The full type name.</param>
        public static void Register(string fullTypeName)
        {
            // This registers into the shared default container, so the mapping is visible to every
            // caller in the process from now on.
            Container.Register(fullTypeName);
        }
        #endregion //Register

        #region Register(Type from, Type to)
        /// <summary>
        /// Register the specified type and implementation.
        /// </summary>
        /// <param name="from">The type registering</param>
        /// <param name="to">The implementation type.</param>
        public static void Register(Type from, Type to)
        {
            // This changes the shared default container's mapping for "from". Calls to Get after
            // this point resolve to "to".
            Container.Register(from, to);
        }
        #endregion //Register

        #region IsRegistered

        /// <summary>
        /// Check to see if a specific type is registered in the container.
        /// </summary>
        /// <param name="type">The type to check for registration.</param>
        /// <returns>True if registered. False if not result.</returns>
        public static bool IsRegistered(Type type)
        {
            // This checks only the default container, not the BusinessObjects child container.
            return Container.IsRegistered(type);
        }
        #endregion //IsRegistered

        #region GetMappedType

        /// <summary>
        /// Gets the implementing type for the specified forward mapped type.
        /// </summary>
        /// <param name="fromType">Type to get a mapping for.</param>
        /// <returns>The implementing type.</returns>
        public static Type GetMappedType(Type fromType)
        {
            return Container.GetMappedType(fromType);
        }
        #endregion //GetMappedType
        #endregion //GetContainer

        #region CmsMessage

        #region GetCmsMessage()
        /// <summary>
        /// Initializes the ICmsMessage Object for CmsMessage API
        /// </summary>
        /// <returns>ICmsMessage</returns>
        public static Messaging.ICmsMessage GetCmsMessage()
        {
            return Container.Get<Messaging.ICmsMessage>();
        }
        #endregion //GetCmsMessage()

        #region GetCmsMessage(EkRequestInformation)
        /// <summary>
        /// Initializes the ICmsMessage Object for CmsMessage API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICmsMessage</returns>
        public static Messaging.ICmsMessage GetCmsMessage(EkRequestInformation requestInformation)
        {
            // The request information is assigned after resolution, so whatever the implementation
            // does while it is being built runs without it. The caller's value, including null,
            // overwrites any value the implementation had.
            Messaging.ICmsMessage obj = Container.Get<Messaging.ICmsMessage>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCmsMessage(EkRequestInformation)
        #endregion //CmsMessage

        #region CmsMessageType

        #region GetCmsMessageType()
        /// <summary>
        ///  Initializes the ICmsMessageType Object for CmsMessageType API
        /// </summary>
        /// <returns>ICmsMessageType</returns>
        public static Messaging.ICmsMessageType GetCmsMessageType()
        {
            return Container.Get<Messaging.ICmsMessageType>();
        }
        #endregion //GetCmsMessageType()

        #region GetCmsMessageType(EkRequestInformation)
        /// <summary>
        /// Initializes the ICmsMessageType Object for CmsMessageType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICmsMessageType</returns>
        public static Messaging.ICmsMessageType GetCmsMessageType(EkRequestInformation requestInformation)
        {
            Messaging.ICmsMessageType obj = Container.Get<Messaging.ICmsMessageType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCmsMessageType(EkRequestInformation)
        #endregion //CmsMessageType

        #region User

        #region GetUser()
        /// <summary>
        /// Initializes the IUser Object for User API
        /// </summary>
        /// <returns>IUser</returns>
        public static IUser GetUser()
        {
            IUser retVal = null;
            // OperationContext.Current is non-null only while a WCF service operation is running
            // on this thread. In that case users come from the BusinessObjects child container.
            // Everywhere else, for example in ASP.NET pages or background code, they come from the
            // default container.
            if (OperationContext.Current != null)
            {
                // Using the child container inside a WCF operation lets IUser be mapped
                // differently for service calls than for in-process web calls.
                retVal = BusinessObjectsContainer.Get<IUser>();
            }
            else
            {
                retVal = Container.Get<IUser>();
            }

            return retVal;
        }
        #endregion //GetUser()

        #region GetUser(EkRequestInformation)
        /// <summary>
        /// Initializes the IUser Object for User API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IUser</returns>
        public static IUser GetUser(EkRequestInformation requestInformation)
        {
            // This goes through GetUser() rather than straight to Container, so the WCF routing
            // above also applies when request information is supplied.
            IUser obj = GetUser();
            // A null result from the container would throw NullReferenceException here rather than
            // be returned.
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetUser(EkRequestInformation)
        #endregion //User

        #region GetAuthenticationUserDataManager
        /// <summary>
        /// Initializes the IAuthenticationUserDataManager for IAuthenticationUserDataManager API
        /// </summary>
        /// <returns>IAuthenticationUserDataManager</returns>
        public static IAuthenticationUserDataManager GetAuthenticationUserDataManager()
        {
            return Container.Get<IAuthenticationUserDataManager>();
        }
        #endregion //User

        #region PrivateMessageManager

        #region GetPrivateMessageManager()
        /// <summary>
        /// Initializes the IPrivateMessageManager Object for PrivateMessageManager API
        /// </summary>
        /// <returns>IPrivateMessageManager</returns>
        public static IPrivateMessageManager GetPrivateMessageManager()
        {
            return Container.Get<IPrivateMessageManager>();
        }
        #endregion //GetPrivateMessageManager()

        #region GetPrivateMessageManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IPrivateMessageManager Object for PrivateMessageManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPrivateMessageManager</returns>
        public static IPrivateMessageManager GetPrivateMessageManager(EkRequestInformation requestInformation)
        {
            IPrivateMessageManager obj = Container.Get<IPrivateMessageManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPrivateMessageManager(EkRequestInformation)
        #endregion //PrivateMessageManager

        #region TagManager

        #region GetTagManager()
        /// <summary>
        /// Initializes the ITagManager Object for TagManager API
        /// </summary>
        /// <returns>ITagManager</returns>
        public static ITagManager GetTagManager()
        {
            return Container.Get<ITagManager>();
        }
        #endregion //GetTagManager()

        #region GetTagManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ITagManager Object for TagManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITagManager</returns>
        public static ITagManager GetTagManager(EkRequestInformation requestInformation)
        {
            ITagManager obj = Container.Get<ITagManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTagManager(EkRequestInformation)
        #endregion //TagManager

        #region CommunityGroup

        #region GetCommunityGroup()
        /// <summary>
        /// Initializes the ICommunityGroup Object for CommunityGroup API
        /// </summary>
        /// <returns>ICommunityGroup</returns>
        public static ICommunityGroup GetCommunityGroup()
        {
            return Container.Get<ICommunityGroup>();
        }
        #endregion //GetCommunityGroup()

        #region GetCommunityGroup(EkRequestInformation)
        /// <summary>
        /// Initializes the ICommunityGroup Object for CommunityGroup API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICommunityGroup</returns>
        public static ICommunityGroup GetCommunityGroup(EkRequestInformation requestInformation)
        {
            ICommunityGroup obj = Container.Get<ICommunityGroup>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCommunityGroup(EkRequestInformation)
        #endregion //CommunityGroup

        #region Tag

        #region GetTag()
        /// <summary>
        /// Initializes the ITag Object for Tag API
        /// </summary>
        /// <returns>ITag</returns>
        public static ITag GetTag()
        {
            return Container.Get<ITag>();
        }
        #endregion //GetTag()

        #region GetTag(EkRequestInformation)
        /// <summary>
        /// Initializes the ITag Object for Tag API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITag</returns>
        public static ITag GetTag(EkRequestInformation requestInformation)
        {
            ITag obj = Container.Get<ITag>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTag(EkRequestInformation)
        #endregion //Tag

        #region MessageBoard

        #region GetMessageBoard()
        /// <summary>
        /// Initializes the IMessageBoard Object for MessageBoard API
        /// </summary>
        /// <returns>IMessageBoard</returns>
        public static IMessageBoard GetMessageBoard()
        {
            return Container.Get<IMessageBoard>();
        }
        #endregion //GetMessageBoard()

        #region GetMessageBoard(EkRequestInformation)
        /// <summary>
        /// Initializes the IMessageBoard Object for MessageBoard API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMessageBoard</returns>
        public static IMessageBoard GetMessageBoard(EkRequestInformation requestInformation)
        {
            IMessageBoard obj = Container.Get<IMessageBoard>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetMessageBoard(EkRequestInformation)
        #endregion //MessageBoard

        #region MicroMessage

        #region GetMicroMessage(EkRequestInformation)
        /// <summary>
        /// Initializes the IMicroMessage Object for MicroMessage API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMicroMessage</returns>
        public static IMicroMessage GetMicroMessage(EkRequestInformation requestInformation)
        {
            IMicroMessage obj = Container.Get<IMicroMessage>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetMicroMessage(EkRequestInformation)
        #endregion //MicroMessage

        #region Forum

        #region GetForum()
        /// <summary>
        /// Initializes the IForum Object for Forum API
        /// </summary>
        /// <returns>IForum</returns>
        public static IForum GetForum()
        {
            return Container.Get<IForum>();
        }
        #endregion //GetForum()

        #region GetForum(EkRequestInformation)
        /// <summary>
        /// Initializes the IForum Object for Forum API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IForum</returns>
        public static IForum GetForum(EkRequestInformation requestInformation)
        {
            IForum obj = Container.Get<IForum>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetForum(EkRequestInformation)
        #endregion //Forum

        #region FlagManager

        #region GetFlagManager()
        /// <summary>
        /// Initializes the IFlagManager Object for FlagManager API
        /// </summary>
        /// <returns>IFlagManager</returns>
        public static IFlagManager GetFlagManager()
        {
            return Container.Get<IFlagManager>();
        }
        #endregion //GetFlagManager()

        #region GetFlagManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IFlagManager Object for FlagManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFlagManager</returns>
        public static IFlagManager GetFlagManager(EkRequestInformation requestInformation)
        {
            IFlagManager obj = Container.Get<IFlagManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetFlagManager(EkRequestInformation)
        #endregion //FlagManager

        #region FriendFolder

        #region GetFriendFolderManager()
        /// <summary>
        /// Initializes the IFriendsTaxonomyManager Object for FriendsTaxonomyManager API
        /// </summary>
        /// <returns>IFriendsTaxonomyManager</returns>
        public static IFriendsTaxonomyManager GetFriendFolderManager()
        {
            return Container.Get<IFriendsTaxonomyManager>();
        }
        #endregion //GetFriendFolderManager()

        #region GetFriendFolderManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IFriendsTaxonomyManager Object for FriendsTaxonomyManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFriendsTaxonomyManager</returns>
        public static IFriendsTaxonomyManager GetFriendFolderManager(EkRequestInformation requestInformation)
        {
            IFriendsTaxonomyManager obj = Container.Get<IFriendsTaxonomyManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetFriendFolderManager(EkRequestInformation)
        #endregion //FriendsTaxonomyManager

        #region FriendsManager

        #region GetFriendsManager()
        /// <summary>
        /// Initializes the IFriendsManager Object for FriendsManager API
        /// </summary>
        /// <returns>IFriendsManager</returns>
        public static IFriendsManager GetFriendsManager()
        {
            return Container.Get<IFriendsManager>();
        }
        #endregion //GetFriendsManager()

        #region GetFriendsManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IFriendsManager Object for FriendsManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFriendsManager</returns>
        public static IFriendsManager GetFriendsManager(EkRequestInformation requestInformation)
        {
            IFriendsManager obj = Container.Get<IFriendsManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetFriendsManager(EkRequestInformation)
        #endregion //FriendsManager

        #region ContentWorkflowConfigurationManager

        #region GetContentWorkflowConfigurationManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentWorkflowConfigurationManager Object for IContentWorkflowConfigurationManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContentWorkflowConfigurationManager</returns>
        public static IContentWorkflowConfigurationManager GetContentWorkflowConfigurationManager(EkRequestInformation requestInformation)
        {
            IContentWorkflowConfigurationManager obj = Container.Get<IContentWorkflowConfigurationManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContentWorkflowConfigurationManager(EkRequestInformation)

        #region GetContentWorkflowConfigurationManager()
        /// <summary>
        /// Initializes the IContentWorkflowConfigurationManager Object for IContentWorkflowConfigurationManager API
        /// </summary>
        /// <returns>IContentWorkflowConfigurationManager</returns>
        public static IContentWorkflowConfigurationManager GetContentWorkflowConfigurationManager()
        {
            return Container.Get<IContentWorkflowConfigurationManager>();
        }
        #endregion //GetContentWorkflowConfigurationManager()
        #endregion

        #region ContentWorkflowActivityManager

        #region GetContentWorkflowActivityManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentWorkflowActivityManager Object for IContentWorkflowActivityManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContentWorkflowActivityManager</returns>
        public static IContentWorkflowActivityManager GetContentWorkflowActivityManager(EkRequestInformation requestInformation)
        {
            IContentWorkflowActivityManager obj = Container.Get<IContentWorkflowActivityManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContentWorkflowActivityManager(EkRequestInformation)

        #region GetContentWorkflowActivityManager()
        /// <summary>
        /// Initializes the IContentWorkflowActivityManager Object for IContentWorkflowActivityManager API
        /// </summary>
        /// <returns>IContentWorkflowActivityManager</returns>
        public static IContentWorkflowActivityManager GetContentWorkflowActivityManager()
        {
            return Container.Get<IContentWorkflowActivityManager>();
        }
        #endregion //GetContentWorkflowActivityManager()
        #endregion

        #region ContentWorkflowDefinitionManager

        #region GetContentWorkflowDefinitionManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentWorkflowDefinitionManager Object for IContentWorkflowDefinitionManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContentWorkflowDefinitionManager</returns>
        public static IContentWorkflowDefinitionManager GetContentWorkflowDefinitionManager(EkRequestInformation requestInformation)
        {
            IContentWorkflowDefinitionManager obj = Container.Get<IContentWorkflowDefinitionManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContentWorkflowDefinitionManager(EkRequestInformation)

        #region GetContentWorkflowDefinitionManager()
        /// <summary>
        /// Initializes the IContentWorkflowDefinitionManager Object for IContentWorkflowDefinitionManager API
        /// </summary>
        /// <returns>IContentWorkflowDefinitionManager</returns>
        public static IContentWorkflowDefinitionManager GetContentWorkflowDefinitionManager()
        {
            return Container.Get<IContentWorkflowDefinitionManager>();
        }
        #endregion //GetContentWorkflowDefinitionManager()
        #endregion

        #region ContentWorkflowInstanceManager

        #region GetContentWorkflowInstanceManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentWorkflowInstanceManager Object for IContentWorkflowInstanceManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContentWorkflowInstanceManager</returns>
        public static IContentWorkflowInstanceManager GetContentWorkflowInstanceManager(EkRequestInformation requestInformation)
        {
            IContentWorkflowInstanceManager obj = Container.Get<IContentWorkflowInstanceManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContentWorkflowInstanceManager(EkRequestInformation)

        #region GetContentWorkflowInstanceManager()
        /// <summary>
        /// Initializes the IContentWorkflowInstanceManager Object for IContentWorkflowInstanceManager API
        /// </summary>
        /// <returns>IContentWorkflowInstanceManager</returns>
        public static IContentWorkflowInstanceManager GetContentWorkflowInstanceManager()
        {
            return Container.Get<IContentWorkflowInstanceManager>();
        }
        #endregion //GetContentWorkflowInstanceManager()
        #endregion

        #region PayPal

        #region GetPayPal()
        /// <summary>
        /// Initializes the IPayPal Object for PayPal API
        /// </summary>
        /// <returns>IPayPal</returns>
        public static IPayPal GetPayPal()
        {
            // There is no request-information overload for this service; it is always resolved
            // bare from the default container.
            return Container.Get<IPayPal>();
        }
        #endregion //GetPayPal()

        #endregion //PayPal

        #region Google

        #region GetGoogle()
        public static IGoogle GetGoogle()
        {
            return Container.Get<IGoogle>();
        }
        #endregion //GetGoogle()

        #endregion //Google

        #region Basket

        #region GetBasket()
        /// <summary>
        /// Initializes the Basket Object for Basket API
        /// </summary>
        /// <returns>Basket</returns>
        public static Basket GetBasket()
        {
            // Basket is resolved by its concrete class rather than by an interface, so only a
            // registration for that class can replace it.
            return Container.Get<Basket>();
        }
        #endregion //GetBasket()

        #region GetBasket(EkRequestInformation)
        /// <summary>
        /// Initializes the Basket Object for Basket API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>Basket</returns>
        public static Basket GetBasket(EkRequestInformation requestInformation)
        {
            var obj = Container.Get<Basket>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetBasket(EkRequestInformation)
        #endregion //Basket

        #region BasketManager

        #region GetBasketManager()
        /// <summary>
        /// Initializes the IBasketManager Object for BasketManager API
        /// </summary>
        /// <returns>IBasketManager</returns>
        public static IBasketManager GetBasketManager()
        {
            return Container.Get<IBasketManager>();
        }
        #endregion //GetBasketManager()

        #region GetBasketManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IBasketManager Object for BasketManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IBasketManager</returns>
        public static IBasketManager GetBasketManager(EkRequestInformation requestInformation)
        {
            IBasketManager obj = Container.Get<IBasketManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetBasketManager(EkRequestInformation)
        #endregion //BasketManager

        #region ProductType

        #region GetProductType()
        /// <summary>
        /// Initializes the IProductType Object for ProductType API
        /// </summary>
        /// <returns>IProductType</returns>
        public static IProductType GetProductType()
        {
            return Container.Get<IProductType>();
        }
        #endregion //GetProductType()

        #region GetProductType(EkRequestInformation)
        /// <summary>
        /// Initializes the IProductType Object for ProductType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IProductType</returns>
        public static IProductType GetProductType(EkRequestInformation requestInformation)
        {
            IProductType obj = Container.Get<IProductType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetProductType(EkRequestInformation)
        #endregion //ProductType

        #region Customer

        #region GetCustomer()
        /// <summary>
        /// Initializes the ICustomer Object for Customer API
        /// </summary>
        /// <returns>ICustomer</returns>
        public static ICustomer GetCustomer()
        {
            return Container.Get<ICustomer>();
        }
        #endregion //GetCustomer()

        #region GetCustomer(EkRequestInformation)
        /// <summary>
        /// Initializes the ICustomer Object for Customer API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomer</returns>
        public static ICustomer GetCustomer(EkRequestInformation requestInformation)
        {
            ICustomer obj = Container.Get<ICustomer>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCustomer(EkRequestInformation)
        #endregion //Customer

        #region Address

        #region GetAddress()
        /// <summary>
        /// Initializes the IAddress Object for Address API
        /// </summary>
        /// <returns>IAddress</returns>
        public static IAddress GetAddress()
        {
            return Container.Get<IAddress>();
        }
        #endregion //GetAddress()

        #region GetAddress(EkRequestInformation)
        /// <summary>
        /// Initializes the IAddress Object for Address API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAddress</returns>
        public static IAddress GetAddress(EkRequestInformation requestInformation)
        {
            IAddress obj = Container.Get<IAddress>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAddress(EkRequestInformation)
        #endregion //Address

        #region Region

        #region GetRegion()
        /// <summary>
        /// Initializes the IRegion Object for Region API
        /// </summary>
        /// <returns>IRegion </returns>
        public static IRegion GetRegion()
        {
            return Container.Get<IRegion>();
        }
        #endregion //GetRegion()

        #region GetRegion(EkRequestInformation)
        /// <summary>
        /// Initializes the IRegion Object for Region API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRegion </returns>
        public static IRegion GetRegion(EkRequestInformation requestInformation)
        {
            IRegion obj = Container.Get<IRegion>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetRegion(EkRequestInformation)
        #endregion //Region

        #region CatalogEntry

        #region GetCatalogEntry()
        /// <summary>
        /// Initializes the ICatalogEntry Object for CatalogEntry API
        /// </summary>
        /// <returns>ICatalogEntry</returns>
        public static ICatalogEntry GetCatalogEntry()
        {
            return Container.Get<ICatalogEntry>();
        }
        #endregion //GetCatalogEntry()

        #region GetCatalogEntry(EkRequestInformation)
        /// <summary>
        /// Initializes the ICatalogEntry Object for CatalogEntry API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICatalogEntry</returns>
        public static ICatalogEntry GetCatalogEntry(EkRequestInformation requestInformation)
        {
            ICatalogEntry obj = Container.Get<ICatalogEntry>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCatalogEntry(EkRequestInformation)
        #endregion //CatalogEntry

        #region CatalogFolder

        #region GetCatalogFolder()
        /// <summary>
        /// Initializes the ICatalogFolder Object for CatalogFolder API
        /// </summary>
        /// <returns>ICatalogFolder</returns>
        public static ICatalogFolder GetCatalogFolder()
        {
            return Container.Get<ICatalogFolder>();
        }
        #endregion //GetCatalogFolder()

        #region GetCatalogFolder(EkRequestInformation)
        /// <summary>
        /// Initializes the ICatalogFolder Object for CatalogFolder API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICatalogFolder</returns>
        public static ICatalogFolder GetCatalogFolder(EkRequestInformation requestInformation)
        {
            ICatalogFolder obj = Container.Get<ICatalogFolder>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCatalogFolder(EkRequestInformation)
        #endregion //CatalogFolder

        #region Contract

        #region GetContract()
        /// <summary>
        /// Initializes the IContract Object for Contract API
        /// </summary>
        /// <returns>IContract</returns>
        public static IContract GetContract()
        {
            return Container.Get<IContract>();
        }
        #endregion //GetContract()

        #region GetContract(EkRequestInformation)
        /// <summary>
        /// Initializes the IContract Object for Contract API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContract</returns>
        public static IContract GetContract(EkRequestInformation requestInformation)
        {
            IContract obj = Container.Get<IContract>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContract(EkRequestInformation)
        #endregion //Contract

        #region OrderManager

        #region GetOrderManager()
        /// <summary>
        /// Initializes the IOrderManager Object for OrderManager API
        /// </summary>
        /// <returns>IOrderManager</returns>
        public static IOrderManager GetOrderManager()
        {
            return Container.Get<IOrderManager>();
        }
        #endregion //GetOrderManager()

        #region GetOrderManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IOrderManager Object for OrderManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IOrderManager</returns>
        public static IOrderManager GetOrderManager(EkRequestInformation requestInformation)
        {
            IOrderManager obj = Container.Get<IOrderManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetOrderManager(EkRequestInformation)
        #endregion //OrderManager

        #region Country

        #region GetCountry()
        /// <summary>
        /// Initializes the ICountry Object for Country API
        /// </summary>
        /// <returns>ICountry</returns>
        public static ICountry GetCountry()
        {
            return Container.Get<ICountry>();
        }
        #endregion //GetCountry()

        #region GetCountry(EkRequestInformation)
        /// <summary>
        /// Initializes the ICountry Object for Country API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICountry</returns>
        public static ICountry GetCountry(EkRequestInformation requestInformation)
        {
            ICountry obj = Container.Get<ICountry>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCountry(EkRequestInformation)
        #endregion //Country

        #region Currency

        #region GetCurrency()
        /// <summary>
        /// Initializes the ICurrency Object for Currency API
        /// </summary>
        /// <returns>ICurrency</returns>
        public static ICurrency GetCurrency()
        {
            return Container.Get<ICurrency>();
        }
        #endregion //GetCurrency()

        #region GetCurrency(EkRequestInformation)
        /// <summary>
        /// Initializes the ICurrency Object for Currency API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICurrency</returns>
        public static ICurrency GetCurrency(EkRequestInformation requestInformation)
        {
            ICurrency obj = Container.Get<ICurrency>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCurrency(EkRequestInformation)
        #endregion //Currency

        #region TaxClass

        #region GetTaxClass()
        /// <summary>
        /// Initializes the ITaxClass Object for TaxClass API
        /// </summary>
        /// <returns>ITaxClass</returns>
        public static ITaxClass GetTaxClass()
        {
            return Container.Get<ITaxClass>();
        }
        #endregion //GetTaxClass()

        #region GetTaxClass(EkRequestInformation)
        /// <summary>
        /// Initializes the ITaxClass Object for TaxClass API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxClass</returns>
        public static ITaxClass GetTaxClass(EkRequestInformation requestInformation)
        {
            ITaxClass obj = Container.Get<ITaxClass>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTaxClass(EkRequestInformation)
        #endregion //TaxClass

        #region TaxType

        #region GetTaxType()
        /// <summary>
        /// Initializes the ITaxType Object for TaxType API
        /// </summary>
        /// <returns>ITaxType</returns>
        public static ITaxType GetTaxType()
        {
            return Container.Get<ITaxType>();
        }
        #endregion //GetTaxType()

        #region GetTaxType(EkRequestInformation)
        /// <summary>
        /// Initializes the ITaxType Object for TaxType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxType</returns>
        public static ITaxType GetTaxType(EkRequestInformation requestInformation)
        {
            ITaxType obj = Container.Get<ITaxType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTaxType(EkRequestInformation)
        #endregion //TaxType

        #region Tax

        #region GetTax()
        /// <summary>
        /// Initializes the ITaxRate Object for Tax API
        /// </summary>
        /// <returns>ITaxRate</returns>
        public static ITaxRate GetTax()
        {
            return Container.Get<ITaxRate>();
        }
        #endregion //GetTax()

        #region GetTax(EkRequestInformation)
        /// <summary>
        /// Initializes the ITaxRate Object for Tax API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxRate</returns>
        public static ITaxRate GetTax(EkRequestInformation requestInformation)
        {
            ITaxRate obj = Container.Get<ITaxRate>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTax(EkRequestInformation)
        #endregion //Tax

        #region Coupon

        #region GetCoupon()
        /// <summary>
        /// Initializes the ICoupon Object for Coupon API
        /// </summary>
        /// <returns>ICoupon</returns>
        public static ICoupon GetCoupon()
        {
            return Container.Get<ICoupon>();
        }
        #endregion //GetCoupon()

        #region GetCoupon(EkRequestInformation)
        /// <summary>
        /// Initializes the ICoupon Object for Coupon API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICoupon</returns>
        public static ICoupon GetCoupon(EkRequestInformation requestInformation)
        {
            ICoupon obj = Container.Get<ICoupon>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCoupon(EkRequestInformation)
        #endregion //Coupon

        #region Warehouse

        #region GetWarehouse()
        /// <summary>
        /// Initializes the IWarehouse Object for Warehouse API
        /// </summary>
        /// <returns>IWarehouse</returns>
        public static IWarehouse GetWarehouse()
        {
            return Container.Get<IWarehouse>();
        }
        #endregion //GetWarehouse()

        #region GetWarehouse(EkRequestInformation)
        /// <summary>
        /// Initializes the IWarehouse Object for Warehouse API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IWarehouse</returns>
        public static IWarehouse GetWarehouse(EkRequestInformation requestInformation)
        {
            IWarehouse obj = Container.Get<IWarehouse>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetWarehouse(EkRequestInformation)
        #endregion //Warehouse

        #region ShippingMethod

        #region GetShippingMethod()
        /// <summary>
        /// Initializes the IShippingMethod Object for ShippingMethod API
        /// </summary>
        /// <returns>IShippingMethod</returns>
        public static IShippingMethod GetShippingMethod()
        {
            return Container.Get<IShippingMethod>();
        }
        #endregion //GetShippingMethod()

        #region GetShippingMethod(EkRequestInformation)
        /// <summary>
        /// Initializes the IShippingMethod Object for ShippingMethod API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IShippingMethod</returns>
        public static IShippingMethod GetShippingMethod(EkRequestInformation requestInformation)
        {
            IShippingMethod obj = Container.Get<IShippingMethod>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetShippingMethod(EkRequestInformation)
        #endregion //ShippingMethod

        #region Recommendation

        #region GetRecommendation()
        /// <summary>
        /// Initializes the IRecommendation Object for Recommendation API
        /// </summary>
        /// <returns>IRecommendation</returns>
        public static IRecommendation GetRecommendation()
        {
            return Container.Get<IRecommendation>();
        }
        #endregion //GetRecommendation()

        #region GetRecommendation(EkRequestInformation)
        /// <summary>
        /// Initializes the IRecommendation Object for Recommendation API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRecommendation</returns>
        public static IRecommendation GetRecommendation(EkRequestInformation requestInformation)
        {
            IRecommendation obj = Container.Get<IRecommendation>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetRecommendation(EkRequestInformation)
        #endregion //Recommendation

        #region Inventory

        #region GetInventory()
        /// <summary>
        /// Initializes the IInventory Object for Inventory API
        /// </summary>
        /// <returns>IInventory</returns>
        public static IInventory GetInventory()
        {
            return Container.Get<IInventory>();
        }
        #endregion //GetInventory()
        #endregion //Inventory

        #region CouponCalculator

        #region GetCouponCalculator()
        /// <summary>
        /// Initializes the ICouponCalculator Object for CouponCalculator API
        /// </summary>
        /// <returns>ICouponCalculator</returns>
        public static ICouponCalculator GetCouponCalculator()
        {
            return Container.Get<ICouponCalculator>();
        }
        #endregion //GetCouponCalculator()
        #endregion //CouponCalculator

        #region TaxCalculator

        #region GetTaxCalculator()
        /// <summary>
        /// Initializes the ITaxCalculator Object for TaxCalculator API
        /// </summary>
        /// <returns>ITaxCalculator</returns>
        public static ITaxCalculator GetTaxCalculator()
        {
            return Container.Get<ITaxCalculator>();
        }
        #endregion //GetTaxCalculator()
        #endregion //TaxCalculator

        #region ShippingCalculator

        #region GetShippingCalculator()
        /// <summary>
        /// Initializes the IShippingCalculator Object for ShippingCalculator API
        /// </summary>
        /// <returns>IShippingCalculator</returns>
        public static IShippingCalculator GetShippingCalculator()
        {
            return Container.Get<IShippingCalculator>();
        }
        #endregion //GetShippingCalculator()
        #endregion //ShippingCalculator

        #region Package

        #region GetPackage()
        /// <summary>
        /// Initializes the IPackage Object for Package API
        /// </summary>
        /// <returns>IPackage</returns>
        public static IPackage GetPackage()
        {
            return Container.Get<IPackage>();
        }
        #endregion //GetPackage()

        #region GetPackage(EkRequestInformation)
        /// <summary>
        /// Initializes the IPackage Object for Package API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPackage</returns>
        public static IPackage GetPackage(EkRequestInformation requestInformation)
        {
            IPackage obj = Container.Get<IPackage>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPackage(EkRequestInformation)
        #endregion //Package

        #region Pricing

        #region GetPricing()
        /// <summary>
        /// Initializes the IPricing Object for Pricing API
        /// </summary>
        /// <returns>IPricing</returns>
        public static IPricing GetPricing()
        {
            return Container.Get<IPricing>();
        }
        #endregion //GetPricing()

        #region GetPricing(EkRequestInformation)
        /// <summary>
        /// Initializes the IPricing Object for Pricing API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPricing</returns>
        public static IPricing GetPricing(EkRequestInformation requestInformation)
        {
            IPricing obj = Container.Get<IPricing>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPricing(EkRequestInformation)
        #endregion //Pricing

        #region Pricebook

        #region GetPricebook()
        /// <summary>
        /// Initializes the IPricebook Object for Pricebook API
        /// </summary>
        /// <returns>IPricebook</returns>
        public static IPricebook GetPricebook()
        {
            return Container.Get<IPricebook>();
        }
        #endregion //GetPricebook()

        #region GetPricebook(EkRequestInformation)
        /// <summary>
        /// Initializes the IPricebook Object for Pricebook API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPricebook</returns>
        public static IPricebook GetPricebook(EkRequestInformation requestInformation)
        {
            IPricebook obj = Container.Get<IPricebook>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPricebook(EkRequestInformation)
        #endregion //Pricebook

        #region ExchangeRate

        #region GetExchangeRate()
        /// <summary>
        /// Initializes the IExchangeRate Object for ExchangeRate API
        /// </summary>
        /// <returns>IExchangeRate</returns>
        public static IExchangeRate GetExchangeRate()
        {
            return Container.Get<IExchangeRate>();
        }
        #endregion //GetExchangeRate()

        #region GetExchangeRate(EkRequestInformation)
        /// <summary>
        /// Initializes the IExchangeRate Object for ExchangeRate API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IExchangeRate</returns>
        public static IExchangeRate GetExchangeRate(EkRequestInformation requestInformation)
        {
            IExchangeRate obj = Container.Get<IExchangeRate>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetExchangeRate(EkRequestInformation)
        #endregion //ExchangeRate

        #region PaymentGateway

        #region GetPaymentGateway()
        /// <summary>
        /// Initializes the IPaymentGateway Object for PaymentGateway API
        /// </summary>
        /// <returns>IPaymentGateway</returns>
        public static IPaymentGateway GetPaymentGateway()
        {
            return Container.Get<IPaymentGateway>();
        }
        #endregion //GetPaymentGateway()

        #region GetPaymentGateway(EkRequestInformation)
        /// <summary>
        /// Initializes the IPaymentGateway Object for PaymentGateway API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPaymentGateway</returns>
        public static IPaymentGateway GetPaymentGateway(EkRequestInformation requestInformation)
        {
            IPaymentGateway obj = Container.Get<IPaymentGateway>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPaymentGateway(EkRequestInformation)
        #endregion //PaymentGateway

        #region PaymentManager

        #region GetPaymentManager()
        /// <summary>
        /// Initializes the IPaymentManager Object for PaymentManager API
        /// </summary>
        /// <returns>IPaymentManager</returns>
        public static IPaymentManager GetPaymentManager()
        {
            return Container.Get<IPaymentManager>();
        }
        #endregion //GetPaymentManager()
        #endregion //PaymentManager

        #region CreditCardType

        #region GetCreditCardType()
        /// <summary>
        /// Initializes the ICreditCardType Object for CreditCardType API
        /// </summary>
        /// <returns>ICreditCardType</returns>
        public static ICreditCardType GetCreditCardType()
        {
            return Container.Get<ICreditCardType>();
        }
        #endregion //GetCreditCardType()

        #region GetCreditCardType(EkRequestInformation)
        /// <summary>
        /// Initializes the ICreditCardType Object for CreditCardType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICreditCardType</returns>
        public static ICreditCardType GetCreditCardType(EkRequestInformation requestInformation)
        {
            ICreditCardType obj = Container.Get<ICreditCardType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCreditCardType(EkRequestInformation)
        #endregion //CreditCardType

        #region CommerceAudit

        #region GetCommerceAudit()
        /// <summary>
        /// Initializes the ICommerceAudit Object for CommerceAudit API
        /// </summary>
        /// <returns>ICommerceAudit</returns>
        public static ICommerceAudit GetCommerceAudit()
        {
            return Container.Get<ICommerceAudit>();
        }
        #endregion //GetCommerceAudit()

        #region GetCommerceAudit(EkRequestInformation)
        /// <summary>
        /// Initializes the ICommerceAudit Object for CommerceAudit API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICommerceAudit</returns>
        public static ICommerceAudit GetCommerceAudit(EkRequestInformation requestInformation)
        {
            ICommerceAudit obj = Container.Get<ICommerceAudit>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCommerceAudit(EkRequestInformation)
        #endregion //CommerceAudit

        #region CatalogEntryManager

        #region GetCatalogEntryManager()
        /// <summary>
        /// Initializes the ICatalogEntryManager Object for CatalogEntryManager API
        /// </summary>
        /// <returns>ICatalogEntryManager</returns>
        public static ICatalogEntryManager GetCatalogEntryManager()
        {
            return Container.Get<ICatalogEntryManager>();
        }
        #endregion //GetCatalogEntryManager()

        #region GetCatalogEntryManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ICatalogEntryManager Object for CatalogEntryManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICatalogEntryManager</returns>
        public static ICatalogEntryManager GetCatalogEntryManager(EkRequestInformation requestInformation)
        {
            ICatalogEntryManager obj = Container.Get<ICatalogEntryManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCatalogEntryManager(EkRequestInformation)
        #endregion //CatalogEntryManager

        #region AddressManager

        #region GetAddressManager()
        /// <summary>
        /// Initializes the IAddressManager Object for AddressManager API
        /// </summary>
        /// <returns>IAddressManager</returns>
        public static IAddressManager GetAddressManager()
        {
            return Container.Get<IAddressManager>();
        }
        #endregion //GetAddressManager()

        #region GetAddressManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IAddressManager Object for AddressManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAddressManager</returns>
        public static IAddressManager GetAddressManager(EkRequestInformation requestInformation)
        {
            IAddressManager obj = Container.Get<IAddressManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAddressManager(EkRequestInformation)
        #endregion //AddressManager

        #region CustomerManager

        #region GetCustomerManager()
        /// <summary>
        /// Initializes the ICustomerManager Object for CustomerManager API
        /// </summary>
        /// <returns>ICustomerManager</returns>
        public static ICustomerManager GetCustomerManager()
        {
            return Container.Get<ICustomerManager>();
        }
        #endregion //GetCustomerManager()

        #region GetCustomerManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ICustomerManager Object for CustomerManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomerManager</returns>
        public static ICustomerManager GetCustomerManager(EkRequestInformation requestInformation)
        {
            ICustomerManager obj = Container.Get<ICustomerManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCustomerManager(EkRequestInformation)
        #endregion //CustomerManager

        #region GetBasketManagerBase()
        /// <summary>
        /// Initializes the IBasketManagerBase Object for BasketManagerBase API
        /// </summary>
        /// <returns>IBasketManagerBase</returns>
        public static IBasketManagerBase GetBasketManagerBase()
        {
            return Container.Get<IBasketManagerBase>();
        }
        #endregion

        #region GetBasketManagerBase(EkRequestInformation)
        /// <summary>
        /// Initializes the IBasketManagerBase Object for BasketManagerBase API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IBasketManagerBase</returns>
        public static IBasketManagerBase GetBasketManagerBase(EkRequestInformation requestInformation)
        {
            IBasketManagerBase obj = Container.Get<IBasketManagerBase>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region ProductTypeManager

        #region GetProductTypeManager()
        /// <summary>
        /// Initializes the IProductTypeManager Object for ProductTypeManager API
        /// </summary>
        /// <returns>IProductTypeManager</returns>
        public static IProductTypeManager GetProductTypeManager()
        {
            return Container.Get<IProductTypeManager>();
        }
        #endregion //GetProductTypeManager()

        #region GetProductTypeManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IProductTypeManager Object for ProductTypeManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IProductTypeManager</returns>
        public static IProductTypeManager GetProductTypeManager(EkRequestInformation requestInformation)
        {
            IProductTypeManager obj = Container.Get<IProductTypeManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetProductTypeManager(EkRequestInformation)
        #endregion //IProductTypeManager

        #region PaymentGatewayManager

        #region GetPaymentGatewayManager()
        /// <summary>
        /// Initializes the IPaymentGatewayManager Object for PaymentGatewayManager API
        /// </summary>
        /// <returns>IPaymentGatewayManager</returns>
        public static IPaymentGatewayManager GetPaymentGatewayManager()
        {
            return Container.Get<IPaymentGatewayManager>();
        }
        #endregion //GetPaymentGatewayManager()

        #region GetPaymentGatewayManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IPaymentGatewayManager Object for PaymentGatewayManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPaymentGatewayManager</returns>
        public static IPaymentGatewayManager GetPaymentGatewayManager(EkRequestInformation requestInformation)
        {
            IPaymentGatewayManager obj = Container.Get<IPaymentGatewayManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPaymentGatewayManager(EkRequestInformation)
        #endregion //PaymentGatewayManager

        #region WarehouseManager

        #region GetWarehouseManager()
        /// <summary>
        /// Initializes the IWarehouseManager Object for WarehouseManager API
        /// </summary>
        /// <returns>IWarehouseManager</returns>
        public static IWarehouseManager GetWarehouseManager()
        {
            return Container.Get<IWarehouseManager>();
        }
        #endregion //GetWarehouseManager()

        #region GetWarehouseManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IWarehouseManager Object for WarehouseManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IWarehouseManager</returns>
        public static IWarehouseManager GetWarehouseManager(EkRequestInformation requestInformation)
        {
            IWarehouseManager obj = Container.Get<IWarehouseManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetWarehouseManager(EkRequestInformation)
        #endregion //WarehouseManager

        #region TaxRateManager

        #region GetTaxRateManager()
        /// <summary>
        /// Initializes the ITaxRateManager Object for ITaxRateManager API
        /// </summary>
        /// <returns>ITaxRateManager</returns>
        public static ITaxRateManager GetTaxRateManager()
        {
            return Container.Get<ITaxRateManager>();
        }
        #endregion //GetTaxRateManager()

        #region GetTaxRateManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ITaxRateManager Object for ITaxRateManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxRateManager</returns>
        public static ITaxRateManager GetTaxRateManager(EkRequestInformation requestInformation)
        {
            ITaxRateManager obj = Container.Get<ITaxRateManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTaxRateManager(EkRequestInformation)
        #endregion //TaxRateManager

        #region Order

        #region GetOrder()
        /// <summary>
        /// Initializes the IOrder Object for Order API
        /// </summary>
        /// <returns>IOrder</returns>
        public static IOrder GetOrder()
        {
            return Container.Get<IOrder>();
        }
        #endregion //GetOrder()

        #region GetOrder(EkRequestInformation)
        /// <summary>
        /// Initializes the IOrder Object for Order API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IOrder</returns>
        public static IOrder GetOrder(EkRequestInformation requestInformation)
        {
            IOrder obj = Container.Get<IOrder>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetOrder(EkRequestInformation)
        #endregion //Order

        #region RecommendationManager

        #region GetRecommendationManager()
        /// <summary>
        /// Initializes the IRecommendationManager Object for IRecommendationManager API
        /// </summary>
        /// <returns>IRecommendationManager</returns>
        public static IRecommendationManager GetRecommendationManager()
        {
            return Container.Get<IRecommendationManager>();
        }
        #endregion //GetRecommendationManager()

        #region GetRecommendationManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IRecommendationManager Object for IRecommendationManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRecommendationManager</returns>
        public static IRecommendationManager GetRecommendationManager(EkRequestInformation requestInformation)
        {
            IRecommendationManager obj = Container.Get<IRecommendationManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetRecommendationManager(EkRequestInformation)
        #endregion //Recommendation

        #region InventoryManager

        #region GetInventoryManager()
        /// <summary>
        /// Initializes the IInventoryManager Object for InventoryManager API
        /// </summary>
        /// <returns>IInventoryManager</returns>
        public static IInventoryManager GetInventoryManager()
        {
            return Container.Get<IInventoryManager>();
        }
        #endregion //GetInventoryManager()

        #region GetInventoryManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IInventoryManager Object for InventoryManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IInventoryManager</returns>
        public static IInventoryManager GetInventoryManager(EkRequestInformation requestInformation)
        {
            IInventoryManager obj = Container.Get<IInventoryManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetInventoryManager(EkRequestInformation)
        #endregion //Inventory

        #region CouponManager

        #region GetCouponManager()
        /// <summary>
        /// Initializes the ICouponManager Object for CouponManager API
        /// </summary>
        /// <returns>ICouponManager</returns>
        public static ICouponManager GetCouponManager()
        {
            return Container.Get<ICouponManager>();
        }
        #endregion //GetCouponManager()

        #region GetCouponManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ICouponManager Object for CouponManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICouponManager</returns>
        public static ICouponManager GetCouponManager(EkRequestInformation requestInformation)
        {
            ICouponManager obj = Container.Get<ICouponManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCouponManager(EkRequestInformation)
        #endregion //CouponManager

        #region BasketItemManager

        #region GetBasketItemManager()
        /// <summary>
        /// Initializes the IBasketItemManager Object for BasketItemManager API
        /// </summary>
        /// <returns>IBasketItemManager</returns>
        public static IBasketItemManager GetBasketItemManager()
        {
            return Container.Get<IBasketItemManager>();
        }
        #endregion //GetBasketItemManager()

        #region GetBasketItemManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IBasketItemManager Object for BasketItemManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IBasketItemManager</returns>
        public static IBasketItemManager GetBasketItemManager(EkRequestInformation requestInformation)
        {
            IBasketItemManager obj = Container.Get<IBasketItemManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetBasketItemManager(EkRequestInformation)
        #endregion //BasketItemManager

        #region GetRequestInfoProvider
        /// <summary>
        /// Initializes the IRequestInfoProvider Object for the RequestInfoProvider API
        /// </summary>
        /// <returns>IRequestInfoProvider</returns>
        public static IRequestInfoProvider GetRequestInfoProvider()
        {
            // This provider has no RequestInformation to set, so only the parameterless form
            // exists.
            return Container.Get<IRequestInfoProvider>();
        }
        #endregion

        #region SiteSetting

        #region GetSiteSetting()
        /// <summary>
        /// Initializes the ISiteSetting Object for SiteSetting API
        /// </summary>
        /// <returns>ISiteSetting</returns>
        public static ISiteSetting GetSiteSetting()
        {
            return Container.Get<ISiteSetting>();
        }
        #endregion //GetSiteSetting()

        #region GetSiteSetting(EkRequestInformation)
        /// <summary>
        /// Initializes the ISiteSetting Object for SiteSetting API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISiteSetting</returns>
        public static ISiteSetting GetSiteSetting(EkRequestInformation requestInformation)
        {
            ISiteSetting obj = Container.Get<ISiteSetting>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetSiteSetting(EkRequestInformation)
        #endregion //SiteSetting

        #region Site
        /// <summary>
        /// Get Site interface
        /// </summary>
        /// <returns>ISite</returns>
        public static ISite GetSite()
        {
            return Container.Get<ISite>();
        }

        /// <summary>
        /// Initializes the ISite Object for Site API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISite</returns>
        public static ISite GetSite(EkRequestInformation requestInformation)
        {
            ISite obj = Container.Get<ISite>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region CacheManager
        /// <summary>
        /// Get CacheManager
        /// </summary>
        /// <returns>ICacheManager</returns>
        public static ICacheManager GetCacheManager()
        {
            return Container.Get<ICacheManager>();
        }
        #endregion //CacheManager

        #region TemplateManager

        #region GetTemplateManager()
        /// <summary>
        /// Initializes the ITemplateManager Object for TemplateManager API
        /// </summary>
        /// <returns>ITemplateManager</returns>
        public static ITemplateManager GetTemplateManager()
        {
            return Container.Get<ITemplateManager>();
        }
        #endregion //GetTemplateManager()

        #region GetTemplateManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ITemplateManager Object for TemplateManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITemplateManager</returns>
        public static ITemplateManager GetTemplateManager(EkRequestInformation requestInformation)
        {
            ITemplateManager obj = Container.Get<ITemplateManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTemplateManager(EkRequestInformation)
        #endregion //TemplateManager

        #region Calendar

        #region GetWebEvent()
        /// <summary>
        /// Initializes the IWebEvent Object for WebEvent API
        /// </summary>
        public static IWebEvent GetWebEvent()
        {
            return Container.Get<IWebEvent>();
        }
        #endregion

        #region GetWebEvent(EkRequestInformation)
        /// <summary>
        /// Initializes the IWebEvent Object for WebEvent API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IWebEvent</returns>
        public static IWebEvent GetWebEvent(EkRequestInformation requestInformation)
        {
            IWebEvent obj = Container.Get<IWebEvent>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion //WebEvent

        #region WebEventManager

        #region GetWebEventManager()
        /// <summary>
        /// Initializes the IWebEventManager Object for WebEventManager API
        /// </summary>
        public static IWebEventManager GetWebEventManager()
        {
            return Container.Get<IWebEventManager>();
        }
        #endregion

        #region GetWebEventManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IWebEventManager Object for WebEventManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IWebEventManager</returns>
        public static IWebEventManager GetWebEventManager(EkRequestInformation requestInformation)
        {
            IWebEventManager obj = Container.Get<IWebEventManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion //WebEventManager

        #region WebCalendar

        #region GetWebCalendar()
        /// <summary>
        /// Initializes the IWebCalendar Object for WebCalendar API
        /// </summary>
        public static IWebCalendar GetWebCalendar()
        {
            return Container.Get<IWebCalendar>();
        }
        #endregion

        #region GetWebCalendar(EkRequestInformation)
        /// <summary>
        /// Initializes the IWebCalendar Object for WebCalendar API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IWebCalendar</returns>
        public static IWebCalendar GetWebCalendar(EkRequestInformation requestInformation)
        {
            IWebCalendar obj = Container.Get<IWebCalendar>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion //WebCalendar

        #region Notifications

        #region GetNotificationPreference()
        /// <summary>
        /// Initializes the INotificationPreference Object for the Notifications API
        /// </summary>
        /// <returns>INotificationPreference</returns>
        public static INotificationPreference GetNotificationPreference()
        {
            return Container.Get<INotificationPreference>();
        }
        #endregion //GetNotificationPreference

        #region GetNotificationPreference(EkRequestInformation)
        /// <summary>
        /// Initializes the INotificationPreference Object for the Notifications API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>INotificationPreference</returns>
        public static INotificationPreference GetNotificationPreference(EkRequestInformation requestInformation)
        {
            INotificationPreference obj = Container.Get<INotificationPreference>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetNotificationPreference(EkRequestInformation)

        #region GetUserNotificationSetting() 
        /// <summary>
        /// Initializes the IUserNotificationSetting Object for the Notifications API
        /// </summary>
        /// <returns>IUserNotificationSetting</returns>
        public static IUserNotificationSetting GetUserNotificationSetting()
        {
            return Container.Get<IUserNotificationSetting>();
        }
        #endregion //GetUserNotificationSetting() 

        #region GetUserNotificationSetting(EkRequestInformation)
        /// <summary>
        /// Initializes the IUserNotificationSetting Object for the Notifications API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IUserNotificationSetting</returns>
        public static IUserNotificationSetting GetUserNotificationSetting(EkRequestInformation requestInformation)
        {
            IUserNotificationSetting obj = Container.Get<IUserNotificationSetting>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetUserNotificationSetting(EkRequestInformation)

        #region GetNotificationAgentSetting()
        /// <summary>
        /// Initializes the INotificationAgentSetting Object for the Notifications API
        /// </summary>
        /// <returns>INotificationAgentSetting</returns>
        public static INotificationAgentSetting GetNotificationAgentSetting()
        {
            return Container.Get<INotificationAgentSetting>();
        }
        #endregion //GetNotificationAgentSetting

        #region GetNotificationAgentSetting(EkRequestInformation)
        /// <summary>
        /// Initializes the INotificationAgentSetting Object for the Notifications API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>INotificationAgentSetting</returns>
        public static INotificationAgentSetting GetNotificationAgentSetting(EkRequestInformation requestInformation)
        {
            INotificationAgentSetting obj = Container.Get<INotificationAgentSetting>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetNotificationAgentSetting(EkRequestInformation)

        #region GetNotification()
        /// <summary>
        /// Initializes the INotification Object for the Notifications API
        /// </summary>
        /// <returns>INotification</returns>
        public static INotification GetNotification()
        {
            return Container.Get<INotification>();
        }
        #endregion //GetNotification

        #region GetNotification(EkRequestInformation)
        /// <summary>
        /// Initializes the INotification Object for the Notifications API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>INotification</returns>
        public static INotification GetNotification(EkRequestInformation requestInformation)
        {
            INotification obj = Container.Get<INotification>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetNotification(EkRequestInformation)

        #region GetActivityQueue()
        /// <summary>
        /// Initializes the IActivityQueue Object for the IActivityQueue API
        /// </summary>
        /// <returns>IActivityQueue</returns>
        public static IActivityQueue GetActivityQueue()
        {
            return Container.Get<IActivityQueue>();
        }
        #endregion //GetActivityQueue

        #region GetActivityQueue(EkRequestInformation)
        /// <summary>
        /// Initializes the IActivityQueue Object for the IActivityQueue API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IActivityQueue</returns>
        public static IActivityQueue GetActivityQueue(EkRequestInformation requestInformation)
        {
            IActivityQueue obj = Container.Get<IActivityQueue>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetActivityQueue(EkRequestInformation)
        #endregion //Notifications

        #region NotificationPublishPreference

        #region GetNotificationPublishPreference()
        /// <summary>
        /// Initializes the INotificationPublishPreference Object for INotificationPublishPreference API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>INotificationPublishPreference</returns>
        public static INotificationPublishPreference GetNotificationPublishPreference(EkRequestInformation requestInformation)
        {
            INotificationPublishPreference obj = Container.Get<INotificationPublishPreference>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetNotificationPublishPreference(EkRequestInformation)

        #endregion //NotificationPublishPreference

        #region Activity

        #region GetActivityStream()
        /// <summary>
        /// Initializes the IActivityStream Object for the IActivityStream API
        /// </summary>
        /// <returns>IActivityStream</returns>
        public static IActivityStream GetActivityStream()
        {
            return Container.Get<IActivityStream>();
        }
        #endregion

        #region GetActivityStream(EkRequestInformation)
        /// <summary>
        /// Initializes the IActivityStream Object for the IActivityStream API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IActivityStream</returns>
        public static IActivityStream GetActivityStream(EkRequestInformation requestInformation)
        {
            IActivityStream obj = Container.Get<IActivityStream>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region Activity

        #region GetActivity()
        /// <summary>
        /// Initializes the IActivity Object for the IActivity API
        /// </summary>
        /// <returns>IActivity</returns>
        public static IActivity GetActivity()
        {
            return Container.Get<IActivity>();
        }
        #endregion

        #region GetActivity(EkRequestInformation)
        /// <summary>
        /// Initializes the IActivity Object for the IActivity API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IActivity</returns>
        public static IActivity GetActivity(EkRequestInformation requestInformation)
        {
            IActivity obj = Container.Get<IActivity>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region ActivityType

        #region GetActivityType()
        /// <summary>
        /// Initializes the IActivityType Object for the IActivityType API
        /// </summary>
        /// <returns>IActivityType</returns>
        public static IActivityType GetActivityType()
        {
            return Container.Get<IActivityType>();
        }
        #endregion

        #region GetActivityType(EkRequestInformation)
        /// <summary>
        /// Initializes the IActivityType Object for the IActivityType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IActivityType</returns>
        public static IActivityType GetActivityType(EkRequestInformation requestInformation)
        {
            IActivityType obj = Container.Get<IActivityType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region ActivityComment
        /// <summary>
        /// Gets ActivityComment.
        /// </summary>
        /// <returns>IActivityComment</returns>
        public static IActivityComment GetActivityComment()
        {
            return Container.Get<IActivityComment>();
        }

        /// <summary>
        /// Gets ActivityComment.
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IActivityComment</returns>
        public static IActivityComment GetActivityComment(EkRequestInformation requestInformation)
        {
            IActivityComment obj = Container.Get<IActivityComment>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region Content

        #region GetContent()

        /// <summary>
        /// Initializes the IContentManager Object for Content API
        /// </summary>
        /// <returns>IContentManager</returns>
        public static IContentManager GetContent()
        {
            return Container.Get<IContentManager>();
        }
        #endregion

        #region GetContent(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentManager Object for Content API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IContentManager</returns>
        public static IContentManager GetContent(EkRequestInformation requestInformation)
        {
            IContentManager obj = Container.Get<IContentManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetContent(EkRequestInformation)
        #endregion //Content

        #region GoogleAnalytics

        #region GetGoogleAnalytics()
        /// <summary>
        /// Initializes the IGoogleAnalyticsV3Manager Object for GoogleAnalyticsV3Manager API
        /// </summary>
        /// <returns>IGoogleAnalyticsV3Manager</returns>
        public static IGoogleAnalyticsV3Manager GetGoogleAnalyticsV3()
        {
            return Container.Get<IGoogleAnalyticsV3Manager>();
        }
        #endregion //GetGoogleAnalytics()
       
        #region GetGoogleAnalyticsV3(EkRequestInformation)

        /// <summary>
        /// Initializes the IGoogleAnalyticsV3Manager Object for GoogleAnalyticsV3Manager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IGoogleAnalyticsV3Manager</returns>
        public static IGoogleAnalyticsV3Manager GetGoogleAnalyticsV3(EkRequestInformation requestInformation)
        {
            IGoogleAnalyticsV3Manager obj = Container.Get<IGoogleAnalyticsV3Manager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetGoogleAnalyticsV3(EkRequestInformation)
        #endregion //GetGoogleAnalyticsV3

        #region Form

        #region GetForm()

        /// <summary>
        /// Initializes the IFormManager Object for Form API
        /// </summary>
        /// <returns>IFormManager</returns>
        public static IFormManager GetForm()
        {
            return Container.Get<IFormManager>();
        }
        #endregion

        #region GetForm(EkRequestInformation)
        /// <summary>
        /// Initializes the IFormManager Object for Form API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFormManager</returns>
        public static IFormManager GetForm(EkRequestInformation requestInformation)
        {
            IFormManager obj = Container.Get<IFormManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetForm(EkRequestInformation)

        #endregion

        #region AssetManager

        #region GetAssetManager()

        /// <summary>
        /// Initializes the IAssetManager Object for AssetManager API
        /// </summary>
        /// <returns>IAssetManager</returns>
        public static IAssetManager GetAssetManager()
        {
            return Container.Get<IAssetManager>();
        }
        #endregion

        #region GetAssetManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IAssetManager Object for AssetManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAssetManager</returns>
        public static IAssetManager GetAssetManager(EkRequestInformation requestInformation)
        {
            IAssetManager obj = Container.Get<IAssetManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAssetManager(EkRequestInformation)
        #endregion //AssetManager

        #region SmartFormConfigurationManager

        #region GetSmartFormConfigurationManager()

        /// <summary>
        /// Initializes the ISmartFormConfigurationManager Object for SmartFormConfigurationManager API
        /// </summary>
        /// <returns>ISmartFormConfigurationManager</returns>
        public static ISmartFormConfigurationManager GetSmartFormConfigurationManager()
        {
            return Container.Get<ISmartFormConfigurationManager>();
        }
        #endregion

        #region GetSmartFormConfigurationManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ISmartFormConfigurationManager Object for SmartFormConfigurationManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISmartFormConfigurationManager</returns>
        public static ISmartFormConfigurationManager GetSmartFormConfigurationManager(EkRequestInformation requestInformation)
        {
            ISmartFormConfigurationManager obj = Container.Get<ISmartFormConfigurationManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetSmartFormConfigurationManager(EkRequestInformation)
        #endregion //SmartFormConfigurationManager

        #region Folder

        #region GetFolder()

        /// <summary>
        /// Initializes the IFolderManager Object for Folder API
        /// </summary>
        /// <returns>IFolderManager</returns>
        public static IFolderManager GetFolder()
        {
            return Container.Get<IFolderManager>();
        }
        #endregion

        #region GetFolder(EkRequestInformation)
        /// <summary>
        /// Initializes the IFolderManager Object for Folder API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFolderManager</returns>
        public static IFolderManager GetFolder(EkRequestInformation requestInformation)
        {
            IFolderManager obj = Container.Get<IFolderManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion //Folder

        #region CustomProperty

        #region GetCustomProperty(EkRequestInformation)
        /// <summary>
        /// Initializes the ICustomProperty Object for CustomProperty API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomProperty</returns>
        public static ICustomProperty GetCustomProperty(EkRequestInformation requestInformation)
        {
            ICustomProperty obj = Container.Get<ICustomProperty>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCustomProperty(EkRequestInformation)
        #endregion //CustomProperty

        #region CustomPropertyObject

        #region GetCustomPropertyObject(EkRequestInformation)
        /// <summary>
        /// Initializes the ICustomPropertyObject Object for CustomPropertyObject API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomPropertyObject</returns>
        public static ICustomPropertyObject GetCustomPropertyObject(EkRequestInformation requestInformation)
        {
            ICustomPropertyObject obj = Container.Get<ICustomPropertyObject>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetCustomPropertyObject(EkRequestInformation)
        #endregion //CustomPropertyObject

        #region Analytics Provider

        #region GetAnalyticsProvider()
        /// <summary>
        /// Gets the IAnalyticsProvider for the Analytics API
        /// </summary>
        /// <returns>IAnalyticsProvider</returns>
        public static IAnalyticsProvider GetAnalyticsProvider()
        {
            // This is the one getter that bypasses the container. The provider comes from
            // AnalyticsDataProviderManager, so container registrations for IAnalyticsProvider are
            // not used here.
            return AnalyticsDataProviderManager.Provider;
        }
        #endregion //GetAnalytics()
        #endregion //AnalyticsProvider

        #region Analytics

        #region GetAnalytics()
        /// <summary>
        /// Initializes the IAnalytics Object for Analytics API
        /// </summary>
        /// <returns>IAnalytics</returns>
        public static IAnalytics GetAnalytics()
        {
            return Container.Get<IAnalytics>();
        }
        #endregion //GetAnalytics()

        #region GetAnalytics(EkRequestInformation)
        /// <summary>
        /// Initializes the IAnalytics Object for Analytics API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAnalytics</returns>
        public static IAnalytics GetAnalytics(EkRequestInformation requestInformation)
        {
            IAnalytics obj = Container.Get<IAnalytics>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAnalytics(EkRequestInformation)
        #endregion //Analytics

        #region AnalyticsEventType

        #region GetAnalyticsEventType()
        /// <summary>
        /// Initializes the IAnalyticsEventType Object for AnalyticsEventType API
        /// </summary>
        /// <returns>IAnalyticsEventType</returns>
        public static IAnalyticsEventType GetAnalyticsEventType()
        {
            return Container.Get<IAnalyticsEventType>();
        }
        #endregion //GetAnalyticsEventType()

        #region GetAnalyticsEventType(EkRequestInformation)
        /// <summary>
        /// Initializes the IAnalyticsEventType Object for AnalyticsEventType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAnalyticsEventType</returns>
        public static IAnalyticsEventType GetAnalyticsEventType(EkRequestInformation requestInformation)
        {
            IAnalyticsEventType obj = Container.Get<IAnalyticsEventType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAnalyticsEventType(EkRequestInformation)

        #endregion //AnalyticsEventType

        #region AnalyticsEventService

        #region GetAnalyticsEventService()
        /// <summary>
        /// Initializes the IAnalyticsEventService Object for AnalyticsEventService API
        /// </summary>
        /// <returns>IAnalyticsEventService</returns>
        public static IAnalyticsEventService GetAnalyticsEventService()
        {
            return Container.Get<IAnalyticsEventService>();
        }
        #endregion //GetAnalyticsEventService()

        #region GetAnalyticsEventService(EkRequestInformation)
        /// <summary>
        /// Initializes the IAnalyticsEventService Object for AnalyticsEventService API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAnalyticsEventService</returns>
        public static IAnalyticsEventService GetAnalyticsEventService(EkRequestInformation requestInformation)
        {
            IAnalyticsEventService obj = Container.Get<IAnalyticsEventService>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetAnalyticsEventService(EkRequestInformation)

        #endregion //AnalyticsEventService

        #region AnalyticsQueryService

        #region GetAnalyticsQueryService()
        /// <summary>
        /// Initializes the IAnalyticsQueryService Object for AnalyticsQueryService API
        /// </summary>
        /// <returns>IAnalyticsQueryService</returns>
        public static IAnalyticsQueryService GetAnalyticsQueryService()
        {
            return Container.Get<IAnalyticsQueryService>();
        }
        #endregion //GetAnalyticsQueryService()

        #endregion //AnalyticsQueryService

        #region Crawler

        #region GetCrawler()
        /// <summary>
        /// Initializes the ICrawler Object for Crawler API
        /// </summary>
        /// <returns>ICrawler</returns>
        public static ICrawler GetCrawler()
        {
            return Container.Get<ICrawler>();
        }
        #endregion


        #endregion //Crawler

        #region SearchSettings

        #region GetSearchSettings()
        /// <summary>
        /// Initializes the ISearchSettings Object for SearchSettings API
        /// </summary>
        /// <returns>ISearchSettings</returns>
        public static ISearchSettings GetSearchSettings()
        {
            return Container.Get<ISearchSettings>();
        }
        #endregion

        #region GetSearchSettings(EkRequestInformation)
        /// <summary>
        /// Initializes the ISearchSettings Object for SearchSettings API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISearchSettings</returns>
        public static ISearchSettings GetSearchSettings(EkRequestInformation requestInformation)
        {
            ISearchSettings obj = Container.Get<ISearchSettings>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //SearchSettings

        #region Synonyms

        #region GetSynonyms()
        /// <summary>
        /// Initializes the ISynonyms Object for Synonyms API
        /// </summary>
        /// <returns>ISynonyms</returns>
        public static ISynonyms GetSynonyms()
        {
            return Container.Get<ISynonyms>();
        }
        #endregion

        #endregion //Synonyms

        #region RelatedQuery

        #region GetRelatedQuery()
        /// <summary>
        /// Initializes the IRelatedQuery Object for RelatedQuery API
        /// </summary>
        /// <returns>IRelatedQuery</returns>
        public static IRelatedQuery GetRelatedQuery()
        {
            return Container.Get<IRelatedQuery>();
        }
        #endregion

        #endregion Related

        #region SuggestedResults

        #region GetSuggestedResults()
        /// <summary>
        /// Initializes the ISuggestedResults Object for SuggestedResults API
        /// </summary>
        /// <returns>ISuggestedResults</returns>
        public static ISuggestedResults GetSuggestedResults()
        {
            return Container.Get<ISuggestedResults>();
        }
        #endregion

        #endregion Suggested Results

        #region SearchManager
        /// <summary>
        /// Initializes the ISearchManager Object for SearchManager API
        /// </summary>
        /// <returns>ISearchManager</returns>
        public static ISearchManager GetSearchManager()
        {
            return Container.Get<ISearchManager>();
        }
        #endregion //SearchManager

        #region GetSearchPropertyRule
        /// <summary>
        /// Gets ISearchPropertyRule
        /// </summary>
        /// <returns>ISearchPropertyRule</returns>
        public static ISearchPropertyRule GetSearchPropertyRule()
        {
            return Container.Get<ISearchPropertyRule>();
        }
        #endregion

        #region IntegratedSearchMapping

        #region GetIntegratedSearchMapping()
        /// <summary>
        /// Initializes the IIntegratedSearchMapping Object for IntegratedSearchMapping API
        /// </summary>
        /// <returns>IIntegratedSearchMapping</returns>
        public static IIntegratedSearchMapping GetIntegratedSearchMapping()
        {
            return Container.Get<IIntegratedSearchMapping>();
        }
        #endregion
        #endregion

        #region GetQueryPropositionManager
        /// <summary>
        /// Gets IQueryPropositionManager
        /// </summary>
        /// <returns>IQueryPropositionManager</returns>
        public static IQueryPropositionManager GetQueryPropositionManager()
        {
            return Container.Get<IQueryPropositionManager>();
        }
        #endregion

        #region MetadataTypeManager

        #region GetMetadataTypeManager()
        /// <summary>
        /// Initializes the IMetadataTypeManager Object for MetadataTypeManager API
        /// </summary>
        /// <returns>IMetadataTypeManager</returns>
        public static IMetadataTypeManager GetMetadataTypeManager()
        {
            return Container.Get<IMetadataTypeManager>();
        }
        #endregion //GetMetadataTypeManager()

        #region GetMetadataTypeManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IMetadataTypeManager Object for MetadataTypeManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMetadataTypeManager</returns>
        public static IMetadataTypeManager GetMetadataTypeManager(EkRequestInformation requestInformation)
        {
            IMetadataTypeManager obj = Container.Get<IMetadataTypeManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetMetadataTypeManager(EkRequestInformation)
        #endregion //MetadataTypeManager

        #region TodoItem

        #region GetTodoItem(EkRequestInformation)
        /// <summary>
        /// Initializes the ITodoItem Object for TodoItem API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITodoItem</returns>
        public static ITodoItem GetTodoItem(EkRequestInformation requestInformation)
        {
            ITodoItem obj = Container.Get<ITodoItem>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTodoItem(EkRequestInformation)
        #endregion //TodoItem

        #region TodoItemComment

        #region GetTodoItemComment(EkRequestInformation)
        /// <summary>
        /// Initializes the ITodoItemComment Object for TodoItemComment API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITodoItemComment</returns>
        public static ITodoItemComment GetTodoItemComment(EkRequestInformation requestInformation)
        {
            ITodoItemComment obj = Container.Get<ITodoItemComment>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTodoItemComment(EkRequestInformation)
        #endregion //TodoItemComment

        #region TodoList

        #region GetTodoList(EkRequestInformation)
        /// <summary>
        /// Initializes the ITodoList Object for TodoList API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITodoList</returns>
        public static ITodoList GetTodoList(EkRequestInformation requestInformation)
        {
            ITodoList obj = Container.Get<ITodoList>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetTodoList(EkRequestInformation)
        #endregion //TodoList

        #region Localization

        #region GetLocaleManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ILocaleManager Object for Locale Content API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ILocaleManager</returns>
        public static ILocaleManager GetLocaleManager(EkRequestInformation requestInformation)
        {
            ILocaleManager obj = Container.Get<ILocaleManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetLocaleManager(EkRequestInformation)

        #region GetLocalizationManager(EkRequestInformation)
        /// <summary>
        /// Initializes the ILocalizationManager Object for Locale Content API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ILocalizationManager</returns>
        public static ILocalizationManager GetLocalizationManager(EkRequestInformation requestInformation)
        {
            ILocalizationManager obj = Container.Get<ILocalizationManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetLocalizationManager(EkRequestInformation)

        #region GetLocalizationObject(EkRequestInformation)
        /// <summary>
        /// Initializes the ILocalizationObject Object for Locale Content API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ILocalizationObject</returns>
        public static ILocalizationObject GetLocalizationObject(EkRequestInformation requestInformation)
        {
            ILocalizationObject obj = Container.Get<ILocalizationObject>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetLocalizationObject(EkRequestInformation)

        #region GetLocaleParser()
        /// <summary>
        /// Initializes the ILocaleParser Object for Locale Parser API
        /// </summary>
        /// <returns>ILocaleParser</returns>
        public static ILocaleParser GetLocaleParser()
        {
            return Container.Get<ILocaleParser>();
        }
        #endregion //GetLocaleParser()
        #endregion //Locale

        #region PageAssociation

        #region GetPageAssociation(EkRequestInformation)
        /// <summary>
        /// Initializes the IPageAssociation Object for PageAssociation API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPageAssociation</returns>
        public static IPageAssociation GetPageAssociation(EkRequestInformation requestInformation)
        {
            IPageAssociation obj = Container.Get<IPageAssociation>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetPageAssociation(EkRequestInformation)
        #endregion //PageAssociation

        #region PageModel

        #region GetPageModel()
        /// <summary>
        /// Initializes the IPageModel Object for Page Model API
        /// </summary>
        /// <returns>IPageModel</returns>
        public static IPageModel GetPageModel()
        {
            return Container.Get<IPageModel>();
        }
        #endregion

        #endregion //PageModel

        #region WidgetSettingsModel

        #region GetWidgetSettingsModel()
        /// <summary>
        /// Initializes the IWidgetSettingsModel Object for Widget Settings Model API
        /// </summary>
        /// <returns>IWidgetSettingsModel</returns>
        public static IWidgetSettingsModel GetWidgetSettingsModel()
        {
            return Container.Get<IWidgetSettingsModel>();
        }
        #endregion

        #endregion //WidgetSettingsModel

        #region GetWidgetListModel
        /// <summary>
        /// Initializes the IWidgetListModel Object for Widget List Model API
        /// </summary>
        /// <returns>IWidgetListModel</returns>
        public static IWidgetListModel GetWidgetListModel()
        {
            return Container.Get<IWidgetListModel>();
        }
        #endregion

        #region GetWidgetModel()

        /// <summary>
        /// Initializes the IWidgetModel Object for Widget Model API
        /// </summary>
        /// <returns>IWidgetModel</returns>
        public static IWidgetModel GetWidgetModel()
        {
            return Container.Get<IWidgetModel>();
        }
        #endregion

        #region GetWidgetListContainerModel()

        /// <summary>
        /// Initializes the IWidgetListContainerModel Object for WidgetListContainer Model API
        /// </summary>
        /// <returns>IWidgetListContainerModel</returns>
        public static IWidgetListContainerModel GetWidgetListContainerModel()
        {
            return Container.Get<IWidgetListContainerModel>();
        }
        #endregion

        #region GetWidgetTypeModel()
        /// <summary>
        /// Initializes the IWidgetTypeModel Object for Widget Type Model API
        /// </summary>
        /// <returns>IWidgetTypeModel</returns>
        public static IWidgetTypeModel GetWidgetTypeModel()
        {
            return Container.Get<IWidgetTypeModel>();
        }
        #endregion

        #region GetMultivariateReportModel()

        /// <summary>
        /// Initializes the IMultivariateReportModel Object for MultivariateReport Model API
        /// </summary>
        /// <returns>IMultivariateReportModel</returns>
        public static IMultivariateReportModel GetMultivariateReportModel()
        {
            return Container.Get<IMultivariateReportModel>();
        }
        #endregion

        #region GetMultivariateExperimentModel

        /// <summary>
        /// Initializes the IMultivariateExperimentModel Object for Multivariate Experiment Model API
        /// </summary>
        /// <returns>IMultivariateExperimentModel</returns>
        public static IMultivariateExperimentModel GetMultivariateExperimentModel()
        {
            return Container.Get<IMultivariateExperimentModel>();
        }
        #endregion //GetMultivariateExperimentModel

        #region GetTemplateModel
        /// <summary>
        /// Initializes the ITemplateModel Object for Template Model API
        /// </summary>
        /// <returns>ITemplateModel</returns>
        public static ITemplateModel GetTemplateModel()
        {
            return Container.Get<ITemplateModel>();
        }
        #endregion

        #region GetWireframeModel
        /// <summary>
        /// Initializes the IWireframeModel Object for Wireframe Model API
        /// </summary>
        /// <returns>IWireframeModel</returns>
        public static IWireframeModel GetWireframeModel()
        {
            return Container.Get<IWireframeModel>();
        }
        #endregion

        #region URL Aliasing

        #region GetURLRequestManager()
        /// <summary>
        /// Initializes the IUrlRequestManager Object for UrlRequestManager API
        /// </summary>
        /// <returns>IUrlRequestManager</returns>
        public static IUrlRequestManager GetURLRequestManager(EkRequestInformation requestInformation)
        {
            IUrlRequestManager obj = Container.Get<IUrlRequestManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetAliasManager()
        /// <summary>
        /// Initializes the IAliasManager Object for AliasManager API
        /// </summary>
        /// <returns>IAliasManager</returns>
        public static IAliasManager GetAliasManager(EkRequestInformation requestInformation)
        {
            IAliasManager obj = Container.Get<IAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetAliasRuleManager()
        /// <summary>
        /// Initializes the IAliasRuleManager Object for AliasRuleManager API
        /// </summary>
        /// <returns>IAliasRuleManager</returns>
        public static IAliasRuleManager GetAliasRuleManager(EkRequestInformation requestInformation)
        {
            IAliasRuleManager obj = Container.Get<IAliasRuleManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetAliasGenerator()
        /// <summary>
        /// Initializes the IAliasGenerator Object for AliasGenerator API
        /// </summary>
        /// <returns>IAliasGenerator"/></returns>
        public static IAliasGenerator GetAliasGenerator(EkRequestInformation requestInformation)
        {
            IAliasGenerator obj = Container.Get<IAliasGenerator>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetAliasSettingsManager()
        /// <summary>
        /// Initializes the IAliasSettingsManager Object for AliasSettingsManager API
        /// </summary>
        /// <returns>IAliasSettingsManager"/></returns>
        public static IAliasSettingsManager GetAliasSettingsManager(EkRequestInformation requestInformation)
        {
            IAliasSettingsManager obj = Container.Get<IAliasSettingsManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }       
        #endregion

        #region GetRedirectManager()
        /// <summary>
        /// Initializes the IRedirectManager Object for RedirectManager API
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns>IRedirectManager</returns>
        public static IRedirectManager GetRedirectManager(EkRequestInformation requestInformation)
        {
            IRedirectManager obj = Container.Get<IRedirectManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region ReplacementCharacterManager

        #region GetReplacementCharacterManager()
        /// <summary>
        /// Initializes the IReplacementCharacterManager Object for IReplacementCharacterManager API
        /// </summary>
        /// <returns>IReplacementCharacterManager</returns>
        public static IReplacementCharacterManager GetReplacementCharacterManager(EkRequestInformation requestInformation)
        {
            IReplacementCharacterManager obj = Container.Get<IReplacementCharacterManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetReplacementCharacterManager()
        #endregion //ReplacementCharacterManager

        #region Validation

        #region GetRequestValidator()
        /// <summary>
        /// Initializes the IRequestValidator Class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRequestValidator</returns>
        public static IRequestValidator GetRequestValidator(EkRequestInformation requestInformation)
        {
            IRequestValidator obj = Container.Get<IRequestValidator>();
            obj.RequestInformation = requestInformation;
            // The cast repeats the declared type of obj and does not change the result.
            return (IRequestValidator)obj;
        }
        #endregion

        #region GetResponseValidator()
        /// <summary>
        /// Initializes the IResponseValidator Class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IResponseValidator</returns>
        public static IResponseValidator GetResponseValidator(EkRequestInformation requestInformation)
        {
            IResponseValidator obj = Container.Get<IResponseValidator>();
            obj.RequestInformation = requestInformation;
            return (IResponseValidator)obj;
        }
        #endregion

        #region GetRedirectDataValidator()
        /// <summary>
        /// Initializes the IRedirectDataValidator Class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRedirectDataValidator</returns>
        public static IRedirectDataValidator GetRedirectDataValidator(EkRequestInformation requestInformation)
        {
            IRedirectDataValidator obj = Container.Get<IRedirectDataValidator>();
            obj.RequestInformation = requestInformation;
            return (IRedirectDataValidator)obj;
        }
        #endregion

        #region GetReplacementCharacterValidator()
        /// <summary>
        /// Initializes the IReplacementCharacterValidator Class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IReplacementCharacterValidator</returns>
        public static IReplacementCharacterValidator GetReplacementCharacterValidator(EkRequestInformation requestInformation)
        {
            IReplacementCharacterValidator obj = Container.Get<IReplacementCharacterValidator>();
            obj.RequestInformation = requestInformation;
            return (IReplacementCharacterValidator)obj;
        }
        #endregion

        #region GetSettingValidator()
        /// <summary>
        /// Initializes the ISettingValidator Class
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISettingValidator</returns>
        public static ISettingValidator GetSettingValidator(EkRequestInformation requestInformation)
        {
            ISettingValidator obj = Container.Get<ISettingValidator>();
            obj.RequestInformation = requestInformation;
            return (ISettingValidator)obj;
        }
        #endregion

        #endregion

        #region GetSiteAliasManager()
        /// <summary>
        /// Initializes the ISiteAliasManager Object for SiteAliasManager API
        /// </summary>
        /// <returns>ISiteAliasManager"/></returns>
        public static ISiteAliasManager GetSiteAliasManager(EkRequestInformation requestInformation)
        {
            ISiteAliasManager obj = Container.Get<ISiteAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetUrlAliasing()
        /// <summary>
        /// Initializes the IUrlAliasing Object for UrlAliasing API
        /// </summary>
        /// <returns>IUrlAliasing</returns>
        public static IUrlAliasing GetUrlAliasing()
        {
            return Container.Get<IUrlAliasing>();
        }
        #endregion
        #endregion //URL Aliasing

       #region Automatic URL Aliasing

        #region GetAutoAliasManager()
        /// <summary>
        /// Initializes the IAutoAliasManager Object for AutoAliasManager API
        /// </summary>
        /// <returns>IAutoAliasManager</returns>
        public static IAutoAliasManager GetAutoAliasManager()
        {
            return Container.Get<IAutoAliasManager>();
        }
        #endregion

        #region GetAutoAliasManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IAutoAliasManager Object for AutoAliasManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IAutoAliasManager"/></returns>
        public static IAutoAliasManager GetAutoAliasManager(EkRequestInformation requestInformation)
        {
            IAutoAliasManager obj = Container.Get<IAutoAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion
        #region Manual Aliasing

        #region GetRegExAliasManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IRegExAliasManager Object for RegExAliasManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRegExAliasManager"/></returns>
        public static IRegExAliasManager GetRegExAliasManager(EkRequestInformation requestInformation)
        {
            IRegExAliasManager obj = Container.Get<IRegExAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
       
        #region GetManualAliasManager()
        /// <summary>
        /// Initializes the IManualAliasManager Object for ManualAliasManager API
        /// </summary>
        /// <returns>IManualAliasManager"/></returns>
        public static IManualAliasManager GetManualAliasManager()
        {
            return Container.Get<IManualAliasManager>();
        }
        #endregion

        #region GetManualAliasManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IManualAliasManager Object for ManualAliasManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IManualAliasManager"/></returns>
        public static IManualAliasManager GetManualAliasManager(EkRequestInformation requestInformation)
        {
            IManualAliasManager obj = Container.Get<IManualAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region GetFacebookCategory()
        /// <summary>
        /// Gets IFacebookCategory
        /// </summary>
        /// <returns>IFacebookCategory</returns>
        public static IFacebookCategory GetFacebookCategory()
        {
            return Container.Get<IFacebookCategory>();
        }
        #endregion

        #region DEVICE 

        #region GetDeviceConfiguration

        /// <summary>
        /// Initializes the ICmsDeviceConfiguration Object for ICmsDeviceConfiguration API
        /// </summary>
        /// <returns>ICmsDeviceConfiguration</returns>
        public static ICmsDeviceConfiguration GetDeviceConfiguration()
        {
            return Container.Get<ICmsDeviceConfiguration>();
        }
        #endregion //GetDeviceConfiguration()

        #region GetDeviceBreakpointManager()
        /// <summary>
        /// Initializes the IDeviceBreakpointManager Object for IDeviceBreakpointManager API
        /// </summary>
        /// <returns>IDeviceBreakpointManager</returns>
        public static IDeviceBreakpointManager GetDeviceBreakpointManager()
        {
            return Container.Get<IDeviceBreakpointManager>();
        }

        /// <summary>
        /// Initializes the IDeviceBreakpointManager Object for IDeviceBreakpointManager API
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns>IDeviceBreakpointManager</returns>
        public static IDeviceBreakpointManager GetDeviceBreakpointManager(EkRequestInformation requestInformation)
        {
            IDeviceBreakpointManager obj = Container.Get<IDeviceBreakpointManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }

        #region GetTemplateDeviceGroupManager()

        /// <summary>
        /// Initializes the ITemplateDeviceGroupManager Object for ITemplateDeviceGroupManager API
        /// </summary>
        /// <returns>ITemplateDeviceGroupManager</returns>
        public static ITemplateDeviceGroupManager GetTemplateDeviceGroupManager()
        {
            return Container.Get<ITemplateDeviceGroupManager>();
        }
        /// <summary>
        /// Initializes the ITemplateDeviceGroupManager Object for ITemplateDeviceGroupManager API
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns>ITemplateDeviceGroupManager</returns>
        public static ITemplateDeviceGroupManager GetTemplateDeviceGroupManager(EkRequestInformation requestInformation)
        {
            ITemplateDeviceGroupManager obj = Container.Get<ITemplateDeviceGroupManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }   
        #endregion  //GetTemplateDeviceGroupManager(EkRequestInformation requestInformation)

        #endregion

        #region GetDeviceConfiguration

        /// <summary>
        /// Initializes the ICmsDeviceConfiguration Object for ICmsDeviceConfiguration API
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns>ICmsDeviceConfiguration</returns>
        public static ICmsDeviceConfiguration GetDeviceConfiguration(EkRequestInformation requestInformation)
        {
            ICmsDeviceConfiguration obj = Container.Get<ICmsDeviceConfiguration>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion //GetDeviceConfiguration()

        #region GetPreviewDeviceManager()

        /// <summary>
        /// Initializes the IDevicePreviewManager Object for DevicePreview API
        /// </summary>
        /// <returns>IDevicePreviewManager</returns>
        public static IDevicePreviewManager GetDevicePreviewManager()
        {
            return Container.Get<IDevicePreviewManager>();
        }
        #endregion

        #endregion

        #region SubscriberManagement

        #region Subscriber

        #region GetSubscriber()

        /// <summary>
        /// Initializes the ISubscriber Object for Subscriber API
        /// </summary>
        /// <returns>ISubscriber</returns>
        public static ISubscriber GetSubscriber()
        {
            return Container.Get<ISubscriber>();
        }
        #endregion

        #region GetSubscriber(EkRequestInformation)
        /// <summary>
        /// Initializes the ISubscriber Object for Subscriber API
        /// </summary>
        /// <returns>ISubscriber</returns>
        public static ISubscriber GetSubscriber(EkRequestInformation requestInformation)
        {
            ISubscriber obj = Container.Get<ISubscriber>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetSubscriberList()

        /// <summary>
        /// Initializes the ISubscriberList Object for SubscriberList API
        /// </summary>
        /// <returns>ISubscriberList</returns>
        public static ISubscriberList GetSubscriberList()
        {
            return Container.Get<ISubscriberList>();
        }
        #endregion

        #region GetSubscriberList(EkRequestInformation)
        /// <summary>
        /// Initializes the ISubscriberList Object for SubscriberList API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ISubscriberList</returns>
        public static ISubscriberList GetSubscriberList(EkRequestInformation requestInformation)
        {
            ISubscriberList obj = Container.Get<ISubscriberList>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region CustomField

        #region GetCustomField()

        /// <summary>
        /// Initializes the ICustomField Object for CustomField API
        /// </summary>
        /// <returns>ICustomField</returns>
        public static ICustomField GetCustomField()
        {
            return Container.Get<ICustomField>();
        }
        #endregion

        #region GetCustomField(EkRequestInformation)
        /// <summary>
        /// Initializes the ICustomField Object for CustomField API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomField</returns>
        public static ICustomField GetCustomField(EkRequestInformation requestInformation)
        {
            ICustomField obj = Container.Get<ICustomField>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region Program
        #region GetProgram()

        /// <summary>
        /// Initializes the IProgram Object for Program API
        /// </summary>
        /// <returns>IProgram</returns>
        public static IProgram GetProgram()
        {
            return Container.Get<IProgram>();
        }
        #endregion

        #region GetProgram(EkRequestInformation)
        /// <summary>
        /// Initializes the IProgram Object for Program API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IProgram</returns>
        public static IProgram GetProgram(EkRequestInformation requestInformation)
        {
            IProgram obj = Container.Get<IProgram>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region Campaign
        #region GetCampaign()

        /// <summary>
        /// Initializes the ICampaign Object for Campaign API
        /// </summary>
        /// <returns>ICampaign</returns>
        public static ICampaign GetCampaign()
        {
            return Container.Get<ICampaign>();
        }
        #endregion

        #region GetCampaign(EkRequestInformation)
        /// <summary>
        /// Initializes the ICampaign Object for Campaign API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICampaign</returns>
        public static ICampaign GetCampaign(EkRequestInformation requestInformation)
        {
            ICampaign obj = Container.Get<ICampaign>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetCampaignType()

        /// <summary>
        /// Initializes the ICampaignType Object for CampaignType API
        /// </summary>
        /// <returns>ICampaignType</returns>
        public static ICampaignType GetCampaignType()
        {
            return Container.Get<ICampaignType>();
        }
        #endregion

        #region GetCampaignType(EkRequestInformation)
        /// <summary>
        /// Initializes the ICampaignType Object for CampaignType API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICampaignType</returns>
        public static ICampaignType GetCampaignType(EkRequestInformation requestInformation)
        {
            ICampaignType obj = Container.Get<ICampaignType>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region Email
        #region GetEmail()

        /// <summary>
        /// Initializes the IEmail Object for Email API
        /// </summary>
        /// <returns>IEmail</returns>
        public static IEmail GetEmail()
        {
            return Container.Get<IEmail>();
        }
        #endregion

        #region GetEmail(EkRequestInformation)
        /// <summary>
        /// Initializes the IEmail Object for Email API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IEmail</returns>
        public static IEmail GetEmail(EkRequestInformation requestInformation)
        {
            IEmail obj = Container.Get<IEmail>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region MarketingActivity
        #region GetMarketingActivity()

        /// <summary>
        /// Initializes the IMarketingActivity Object for MarketingActivity API
        /// </summary>
        /// <returns>IMarketingActivity</returns>
        public static IMarketingActivity GetMarketingActivity()
        {
            return Container.Get<IMarketingActivity>();
        }
        #endregion

        #region GetMarketingActivity(EkRequestInformation)
        /// <summary>
        /// Initializes the IMarketingActivity Object for MarketingActivity API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMarketingActivity</returns>
        public static IMarketingActivity GetMarketingActivity(EkRequestInformation requestInformation)
        {
            IMarketingActivity obj = Container.Get<IMarketingActivity>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region Scoring

        #region GetScoring()

        /// <summary>
        /// Initializes the IScoring Object for Scoring API
        /// </summary>
        /// <returns>IScoring</returns>
        public static IScoring GetScoring()
        {
            return Container.Get<IScoring>();
        }
        #endregion
        #region GetScoring(EkRequestInformation)
        /// <summary>
        /// Initializes the IScoring Object for Scoring API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IScoring</returns>
        public static IScoring GetScoring(EkRequestInformation requestInformation)
        {
            IScoring obj = Container.Get<IScoring>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion
        #endregion

        #region GetContentRatingManager
        /// <summary>
        /// Initializes the IContentRatingManager Object for IContentRatingManager API
        /// </summary>
        /// <returns>IContentRatingManager</returns>
        public static IContentRatingManager GetContentRatingManager()
        {
            return Container.Get<IContentRatingManager>();
        }
        #endregion

        #region GetContentRatingManager(EkRequestInformation)
        /// <summary>
        /// Initializes the IContentRatingManager Object for IContentRatingManager API
        /// </summary>
        /// <returns>IContentRatingManager</returns>
        public static IContentRatingManager GetContentRatingManager(EkRequestInformation requestInformation)
        {
            IContentRatingManager obj = Container.Get<IContentRatingManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetUserOrganization
        /// <summary>
        /// Gets IUserOrganization.
        /// </summary>
        /// <returns>IUserOrganization</returns>
        public static IUserOrganization GetUserOrganization()
        {
            return Container.Get<IUserOrganization>();
        }
        #endregion
        #region GetPasswordValidation()
        /// <summary>
        /// Initializes the IPasswordValidation Object for Password Validation API
        /// </summary>
        /// <returns>IPasswordValidation</returns>
        public static Cms.Commerce.IPasswordValidation GetPasswordValidation()
        {
            // The interface is qualified with Cms.Commerce to pick the Commerce
            // IPasswordValidation, not any other type of the same name brought in by the using
            // directives.
            return Container.Get<Cms.Commerce.IPasswordValidation>();
        }

        #endregion //GetPasswordValidation()

        #region GetPasswordHistory()

        /// <summary>
        /// Initializes the IPasswordHistory Object for Password History API
        /// </summary>
        /// <returns>IPasswordHistory</returns>
        public static IPasswordHistory GetPasswordHistory()
        {
            return Container.Get<IPasswordHistory>();
        }

        #endregion //GetPasswordHistory()

        #region GetPasswordHistory(EkRequestInformation)

        /// <summary>
        /// Initializes the IPasswordHistory Object for Password History API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPasswordHistory</returns>
        public static IPasswordHistory GetPasswordHistory(EkRequestInformation requestInformation)
        {
            IPasswordHistory obj = Container.Get<IPasswordHistory>();
            obj.RequestInformation = requestInformation;
            return obj;
        }

        #endregion //GetPasswordHistory(EkRequestInformation)

        #region KPI
        /// <summary>
        /// Initializes the IKPI Object for KPI API
        /// </summary>
        /// <returns>IKPI</returns>
        public static IKPI GetKPI()
        {
            return Container.Get<IKPI>();
        }
        #endregion
        #region CmsSecurity
        /// <summary>
        /// Gets ICmsSecurity
        /// </summary>
        /// <returns>ICmsSecurity</returns>
        public static ICmsSecurity GetCmsSecurity()
        {
            return Container.Get<ICmsSecurity>();
        }
        #endregion

        #region MailServer
        /// <summary>
        /// Get the IMailServer Factory Object for the Mail Server API
        /// </summary>
        /// <returns>A qualified IMailServer</returns>
        public static IMailServer GetMailServer()
        {
            return Container.Get<IMailServer>();
        }

        /// <summary>
        /// Get the IMailServer Factory Object for the Mail Server API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>A qualified IMailServer</returns>
        public static IMailServer GetMailServer(EkRequestInformation requestInformation)
        {
            IMailServer obj = Container.Get<IMailServer>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region CmsDictionary

        #region GetCmsDictionary()
        /// <summary>
        /// Get the CmsDictionary Object for the CmsDictionary API.        
        /// </summary>
        /// <returns>A qualified CmsDictionary</returns>
        public static ICmsDictionary GetCmsDictionary()
        {
            return Container.Get<ICmsDictionary>();
        }

        #endregion

        #region GetCmsDictionary(EkRequestInformation)

        /// <summary>
        /// Get the CmsDictionary Object for the CmsDictionary API.
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>A qualified CmsDictionary</returns>
        public static ICmsDictionary GetCmsDictionary(EkRequestInformation requestInformation)
        {
            ICmsDictionary obj = Container.Get<ICmsDictionary>();
            obj.RequestInformation = requestInformation;

            return obj;
        }

        #endregion

        #endregion

        #region LocaleContent

        #region GetLocaleContent()

        /// <summary>
        /// Initializes the ILocaleContent Object for Locale Content API
        /// </summary>
        /// <returns>ILocaleContent</returns>
        public static ILocaleContent GetLocaleContent()
        {
            return Container.Get<ILocaleContent>();
        }

        #endregion

        #region GetLocaleContent(EkRequestInformation)

        /// <summary>
        /// Initializes the ILocaleContent Object for Locale Content API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ILocaleContent</returns>
        public static ILocaleContent GetLocaleContent(EkRequestInformation requestInformation)
        {
            ILocaleContent obj = Container.Get<ILocaleContent>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion

        #region MarketingPage

        #region GetMarketingPage()

        /// <summary>
        /// Initializes the IMarketingPage Object for Marketing Page API
        /// </summary>
        /// <returns>IMarketingPage</returns>
        public static IMarketingPage GetMarketingPage()
        {
            return Container.Get<IMarketingPage>();
        }

        #endregion

        #region GetMarketingPage(EkRequestInformation)

        /// <summary>
        /// Initializes the IMarketingPage Object for Marketing Page API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMarketingPage</returns>
        public static IMarketingPage GetMarketingPage(EkRequestInformation requestInformation)
        {
            IMarketingPage obj = Container.Get<IMarketingPage>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region TaskManager

        #region GetTaskManager()

        /// <summary>
        /// Initializes the ITaskManager Object for TaskManager API
        /// </summary>
        /// <returns>ITaskManager</returns>
        public static ITaskManager GetTaskManager()
        {
            return Container.Get<ITaskManager>();
        }

        #endregion

        #region GetTaskManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ITaskManager Object for TaskManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaskManager</returns>
        public static ITaskManager GetTaskManager(EkRequestInformation requestInformation)
        {
            ITaskManager obj = Container.Get<ITaskManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //TaskManager

        #region TaskCommentManager

        #region GetTaskCommentManager()

        /// <summary>
        /// Initializes the ITaskCommentManager Object for TaskCommentManager API
        /// </summary>
        /// <returns>ITaskCommentManager</returns>
        public static ITaskCommentManager GetTaskCommentManager()
        {
            return Container.Get<ITaskCommentManager>();
        }

        #endregion

        #region GetTaskCommentManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ITaskCommentManager Object for TaskCommentManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaskCommentManager</returns>
        public static ITaskCommentManager GetTaskCommentManager(EkRequestInformation requestInformation)
        {
            ITaskCommentManager obj = Container.Get<ITaskCommentManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //TaskCommentManager

        #region UserGroup

        #region GetUserGroup()

        /// <summary>
        /// Initializes the IUserGroup Object for UserGroup API
        /// </summary>
        /// <returns>IUserGroup</returns>
        public static IUserGroup GetUserGroup()
        {
            return Container.Get<IUserGroup>();
        }

        #endregion

        #region GetUserGroup(EkRequestInformation)

        /// <summary>
        /// Initializes the IUserGroup Object for UserGroup API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IUserGroup</returns>
        public static IUserGroup GetUserGroup(EkRequestInformation requestInformation)
        {
            IUserGroup obj = Container.Get<IUserGroup>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region CustomPropertyManager

        #region GetCustomPropertyManager()

        /// <summary>
        /// Initializes the ICustomPropertyManager Object for the ICustomPropertyManager API
        /// </summary>
        /// <returns>ICustomPropertyManager</returns>
        public static ICustomPropertyManager GetCustomPropertyManager()
        {
            return Container.Get<ICustomPropertyManager>();
        }

        #endregion

        #region GetCustomPropertyManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ICustomPropertyManager Object for the ICustomPropertyManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICustomPropertyManager</returns>
        public static ICustomPropertyManager GetCustomPropertyManager(EkRequestInformation requestInformation)
        {
            ICustomPropertyManager obj = Container.Get<ICustomPropertyManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //CustomPropertyManager

        #region TaskCategoryManager

        #region GetTaskCategoryManager()

        /// <summary>
        /// Initializes the ITaskCategoryManager Object for TaskCategoryManager API
        /// </summary>
        /// <returns>ITaskCategoryManager</returns>
        public static ITaskCategoryManager GetTaskCategoryManager()
        {
            return Container.Get<ITaskCategoryManager>();
        }

        #endregion

        #region GetTaskCategoryManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ITaskCategoryManager Object for TaskCategoryManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaskCategoryManager</returns>
        public static ITaskCategoryManager GetTaskCategoryManager(EkRequestInformation requestInformation)
        {
            ITaskCategoryManager obj = Container.Get<ITaskCategoryManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region CollectionManager

        #region GetCollectionManager()

        /// <summary>
        /// Initializes the ICollectionManager Object for Collection API
        /// </summary>
        /// <returns>ICollectionManager</returns>
        public static ICollectionManager GetCollectionManager()
        {
            return Container.Get<ICollectionManager>();
        }

        #endregion

        #region GetCollectionManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ICollectionManager Object for Collection API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICollectionManager</returns>
        public static ICollectionManager GetCollectionManager(EkRequestInformation requestInformation)
        {
            ICollectionManager obj = Container.Get<ICollectionManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //CollectionManager

        #region TaxonomyManager

        #region GetTaxonomyManager()

        /// <summary>
        /// Initializes the ITaxonomyManager Object for Taxonomy API
        /// </summary>
        /// <returns>ITaxonomyManager</returns>
        public static ITaxonomyManager GetTaxonomyManager()
        {
            return Container.Get<ITaxonomyManager>();
        }

        #endregion

        #region GetTaxonomyManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ITaxonomyManager Object for Taxonomy API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxonomyManager</returns>
        public static ITaxonomyManager GetTaxonomyManager(EkRequestInformation requestInformation)
        {
            ITaxonomyManager obj = Container.Get<ITaxonomyManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //TaxonomyManager

        #region TaxonomyItemManager

        #region GetTaxonomyItemManager()

        /// <summary>
        /// Initializes the ITaxonomyItemManager Object for TaxonomyItem API
        /// </summary>
        /// <returns>ITaxonomyItemManager</returns>
        public static ITaxonomyItemManager GetTaxonomyItemManager()
        {
            return Container.Get<ITaxonomyItemManager>();
        }

        #endregion

        #region GetTaxonomyItemManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ITaxonomyItemManager Object for TaxonomyItem API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ITaxonomyItemManager</returns>
        public static ITaxonomyItemManager GetTaxonomyItemManager(EkRequestInformation requestInformation)
        {
            ITaxonomyItemManager obj = Container.Get<ITaxonomyItemManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //TaxonomyItemManager

        #region MenuManager

        #region GetMenuManager()

        /// <summary>
        /// Initializes the IMenuManager Object for Menu API
        /// </summary>
        /// <returns>IMenuManager</returns>
        public static IMenuManager GetMenuManager()
        {
            return Container.Get<IMenuManager>();
        }

        #endregion

        #region GetMenuManager(EkRequestInformation)

        /// <summary>
        /// Initializes the IMenuManager Object for Menu API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMenuManager</returns>
        public static IMenuManager GetMenuManager(EkRequestInformation requestInformation)
        {
            IMenuManager obj = Container.Get<IMenuManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //MenuManager

        #region CommunityGroupManager

        #region GetCommunityGroupManager()

        /// <summary>
        /// Initializes the ICommunityGroupManager Object for CommunityGroup API
        /// </summary>
        /// <returns>ICommunityGroupManager</returns>
        public static ICommunityGroupManager GetCommunityGroupManager()
        {
            return Container.Get<ICommunityGroupManager>();
        }

        #endregion

        #region GetCommunityGroupManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ICommunityGroupManager Object for CommunityGroup API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICommunityGroupManager</returns>
        public static ICommunityGroupManager GetCommunityGroupManager(EkRequestInformation requestInformation)
        {
            ICommunityGroupManager obj = Container.Get<ICommunityGroupManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //CommunityGroupManager

        #region MessageBoardManager

        #region GetMessageBoardManager()

        /// <summary>
        /// Initializes the IMessageBoardManager Object for MessageBoard API
        /// </summary>
        /// <returns>IMessageBoardManager</returns>
        public static IMessageBoardManager GetMessageBoardManager()
        {
            return Container.Get<IMessageBoardManager>();
        }

        #endregion

        #region GetMessageBoardManager()

        /// <summary>
        /// Initializes the IMessageBoardManager Object for MessageBoard API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IMessageBoardManager</returns>
        public static IMessageBoardManager GetMessageBoardManager(EkRequestInformation requestInformation)
        {
            IMessageBoardManager obj = Container.Get<IMessageBoardManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //MessageBoardManager

        #region FavoriteManager

        #region GetFavoriteManager()

        /// <summary>
        /// Initializes the IFavoriteManager Object for FavoriteManager API
        /// </summary>
        /// <returns>IFavoriteManager</returns>
        public static IFavoriteManager GetFavoriteManager()
        {
            return Container.Get<IFavoriteManager>();
        }

        #endregion

        #region GetFavoriteManager()

        /// <summary>
        /// Initializes the IFavoriteManager Object for FavoriteManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFavoriteManager</returns>
        public static IFavoriteManager GetFavoriteManager(EkRequestInformation requestInformation)
        {
            IFavoriteManager obj = Container.Get<IFavoriteManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //FavoriteManager

        #region FavoriteTaxonomyManager

        #region GetFavoriteFolderManager()

        /// <summary>
        /// Initializes the IFavoriteTaxonomyManager Object for FavoriteFolderManager API
        /// </summary>
        /// <returns>IFavoriteTaxonomyManager</returns>
        public static IFavoriteTaxonomyManager GetFavoriteFolderManager()
        {
            return Container.Get<IFavoriteTaxonomyManager>();
        }

        #endregion

        #region GetFavoriteFolderManager(EkRequestInformation)

        /// <summary>
        /// Initializes the IFavoriteTaxonomyManager Object for FavoriteFolderManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFavoriteTaxonomyManager</returns>
        public static IFavoriteTaxonomyManager GetFavoriteFolderManager(EkRequestInformation requestInformation)
        {
            IFavoriteTaxonomyManager obj = Container.Get<IFavoriteTaxonomyManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //FavoriteTaxonomyManager

        #region LibraryManager

        #region GetLibraryManager()

        /// <summary>
        /// Initializes the ILibraryManager Object for Library API
        /// </summary>
        /// <returns>ILibraryManager</returns>
        public static ILibraryManager GetLibraryManager()
        {
            return Container.Get<ILibraryManager>();
        }

        #endregion

        #region GetLibraryManager(EkRequestInformation)

        /// <summary>
        /// Initializes the ILibraryManager Object for Library API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ILibraryManager</returns>
        public static ILibraryManager GetLibraryManager(EkRequestInformation requestInformation)
        {
            ILibraryManager obj = Container.Get<ILibraryManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //LibraryManager

        #region FlagDefinitionManager

        #region GetFlagDefinitionManager()

        /// <summary>
        /// Initializes the IFlagDefinitionManager Object for FlagDefinitionManager API
        /// </summary>
        /// <returns>IFlagDefinitionManager</returns>
        public static IFlagDefinitionManager GetFlagDefinitionManager()
        {
            return Container.Get<IFlagDefinitionManager>();
        }

        #endregion

        #region GetFlagDefinitionManager(EkRequestInformation)

        /// <summary>
        /// Initializes the IFlagDefinitionManager Object for FlagDefinitionManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IFlagDefinitionManager</returns>
        public static IFlagDefinitionManager GetFlagDefinitionManager(EkRequestInformation requestInformation)
        {
            IFlagDefinitionManager obj = Container.Get<IFlagDefinitionManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //FlagDefinitionManager

        #region PermissionManager

        #region GetPermissionManager()

        /// <summary>
        /// Initializes the IPermissionManager Object for PermissionManager API
        /// </summary>
        /// <returns>IPermissionManager</returns>
        public static IPermissionManager GetPermissionManager()
        {
            return Container.Get<IPermissionManager>();
        }

        #endregion

        #region GetPermissionManager(EkRequestInformation)

        /// <summary>
        /// Initializes the IPermissionManager Object for PermissionManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPermissionManager</returns>
        public static IPermissionManager GetPermissionManager(EkRequestInformation requestInformation)
        {
            IPermissionManager obj = Container.Get<IPermissionManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //PermissionManager

        #region CommunityAliasManager

        #region GetCommunityAliasManager()
        /// <summary>
        /// Get CommunityAliasManager
        /// </summary>
        /// <returns>ICommunityAliasManager</returns>
        public static ICommunityAliasManager GetCommunityAliasManager()
        {
            return Container.Get<ICommunityAliasManager>();
        }
        #endregion

        #region GetCommunityAliasManager(EkRequestInformation)
        /// <summary>
        /// Get CommunityAliasManager
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICommunityAliasManager</returns>
        public static ICommunityAliasManager GetCommunityAliasManager(EkRequestInformation requestInformation)
        {
            ICommunityAliasManager obj = Container.Get<ICommunityAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //CommunityAliasManager

        #region CommonAliasManager

        #region GetCommonAliasManager()
        /// <summary>
        /// Get CommonAliasManager
        /// </summary>
        /// <returns>ICommonAliasManager</returns>
        public static ICommonAliasManager GetCommonAliasManager()
        {
            return Container.Get<ICommonAliasManager>();
        }
        #endregion

        #region GetCommonAliasManager(EkRequestInformation)
        /// <summary>
        /// Get CommonAliasManager
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>ICommonAliasManager</returns>
        public static ICommonAliasManager GetCommonAliasManager(EkRequestInformation requestInformation)
        {
            ICommonAliasManager obj = Container.Get<ICommonAliasManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //CommonAliasManager

        #region Registration

        public static IRegistrationServiceDal GetRegistrationServiceDal()
        {
            return Container.Get<IRegistrationServiceDal>();
        }

        public static IRegistrationServiceDal GetRegistrationServiceDal(EkRequestInformation requestInformation)
        {
            IRegistrationServiceDal obj = Container.Get<IRegistrationServiceDal>();
            obj.RequestInformation = requestInformation;
            return obj;
        }

        #endregion

        #region RatingManager

        #region GetRatingManager()

        /// <summary>
        /// Initializes the IRatingManager Object for RatingManager API
        /// </summary>
        /// <returns>IRatingManager</returns>
        public static IRatingManager GetRatingManager()
        {
            return Container.Get<IRatingManager>();
        }

        #endregion

        #region GetRatingManager(EkRequestInformation)

        /// <summary>
        /// Initializes the IRatingManager Object for RatingManager API
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IRatingManager</returns>
        public static IRatingManager GetRatingManager(EkRequestInformation requestInformation)
        {
            IRatingManager obj = Container.Get<IRatingManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion //RatingManager

        #region DXH

        #region GetDxhObjectMap()

        /// <summary>
        /// Gets the IDxHMapping for the DxhObjectMap Api
        /// </summary>
        /// <returns>A qualified IDxHMapping</returns>
        public static IDxHMapping GetDxhObjectMap()
        {
            return Container.Get<IDxHMapping>();

        }

        /// <summary>
        /// Gets the IDxHMapping for the DxhObjectMap Api
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>A qualified IDxHMapping</returns>
        public static IDxHMapping GetDxhObjectMap(EkRequestInformation requestInformation)
        {
            IDxHMapping obj = Container.Get<IDxHMapping>();
            obj.RequestInformation = requestInformation;
            return obj;
        }

        #endregion

        #region GetDxHConnection()

        /// <summary>
        /// Gets the IDxHConnection for the DxHConnection Api
        /// </summary>
        /// <returns>A qualified IDxHConnection</returns>
        public static IDxHConnection GetDxHConnection()
        {
            return Container.Get<IDxHConnection>();
        }

        /// <summary>
        /// Gets the IDxHConnection for the DxHConnection Api
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>A qualified IDxHConnection</returns>
        public static IDxHConnection GetDxHConnection(EkRequestInformation requestInformation)
        {
            IDxHConnection obj = Container.Get<IDxHConnection>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region GetDxHUserConnection()

        /// <summary>
        /// Gets the IDxHUserConnection for the DxHUserConnection Api
        /// </summary>
        /// <returns>A qualified IDxHUserConnection</returns>
        public static IDxHUserConnection GetDxHUserConnection()
        {
            return Container.Get<IDxHUserConnection>();
        }

        /// <summary>
        /// Gets the IDxHUserConnection for the DxHUserConnection Api
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>A qualified IDxHUserConnection</returns>
        public static IDxHUserConnection GetDxHUserConnection(EkRequestInformation requestInformation)
        {
            IDxHUserConnection obj = Container.Get<IDxHUserConnection>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region PackageManager

        #region GetPackageManager()

        /// <summary>
        /// Gets IPackageManager
        /// </summary>
        /// <returns>IPackageManager</returns>
        public static IPackageManager GetPackageManager()
        {
            return Container.Get<IPackageManager>();
        }

        #endregion

        #region GetPackageManager(EkRequestInformation)

        /// <summary>
        /// Gets IPackageManager
        /// </summary>
        /// <param name="requestInformation">EkRequestInformation</param>
        /// <returns>IPackageManager</returns>
        public static IPackageManager GetPackageManager(EkRequestInformation requestInformation)
        {
            IPackageManager obj = Container.Get<IPackageManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #endregion

        #region Style

        /// <summary>
        /// Gets StyleManager
        /// </summary>
        /// <param name="requestInformation"></param>
        /// <returns> IStyleManager </returns>
        public static IStyleManager GetStyleManager(EkRequestInformation requestInformation)
        {
            IStyleManager obj = Container.Get<IStyleManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }

        #endregion

        #region //CTAManager

        #region GetCTA()
        /// <summary>
        /// Get CTAManager
        /// </summary>
        /// <returns>ICallToActionManager</returns>
        public static ICallToActionManager GetCTA(EkRequestInformation requestInformation)
        {
            ICallToActionManager obj = Container.Get<ICallToActionManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region //Exact Target

        #region GetExactTarget()
        /// <summary>
        /// Get Exact Target Api
        /// </summary>
        /// <returns>IExactTargetManager</returns>
        public static IExactTargetManager GetExactTarget(EkRequestInformation requestInformation)
        {
            IExactTargetManager obj = Container.Get<IExactTargetManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion

        #region  //Landing Page

        #region GetLandingPage()
        /// <summary>
        /// Get Landing Page
        /// </summary>
        /// <returns>ILandingPageManager</returns>
        public static ILandingPageManager GetLandingPageManager(EkRequestInformation requestInformation)
        {
            ILandingPageManager obj = Container.Get<ILandingPageManager>();
            obj.RequestInformation = requestInformation;
            return obj;
        }
        #endregion
        #endregion
        #endregion
        #endregion

        #region GetStrategyList

        /// <summary>
        /// Gets a list of strategies as specified in the strategies element in the framework
        /// of the configuration file
        /// </summary>
        /// <typeparam name="T">the class that this strategy inherits from</typeparam>
        /// <param name="objectName">The name of the strategy object as defined in the configuration file</param>
        /// <returns>A list of strategies</returns>
        public static List<T> GetStrategyList<T>(string objectName) where T : class
        {
            // First get the framework objects
            List<T> strategies = GetJallavikStrategyList<T>(objectName);

            // strategy and objectType are declared outside the loop, so each pass starts with the
            // values left by the previous element.
            T strategy = null;

            Type objectType = null;

            // Without an "objectFactory" section only the built-in strategies are returned, and
            // configuration can add nothing.
            if (ObjectFactorySection == null)
            {
                // The built-in list is returned as it stands, including any null entries left
                // where an "as T" cast did not match.
                return strategies;
            }

            // This is looked up by the same objectName used for the built-in switch. A name that
            // matches no configured element gives null and skips the loop.
            ObjectStrategyConfigElement objectStrategyElement = ObjectFactorySection.ObjectStrategies[objectName];

            if (objectStrategyElement != null)
            {
                // Configured strategies are added after the built-ins and in configuration order.
                // Built-ins therefore always come first in the returned list.
                foreach (StrategyConfigElement element in objectStrategyElement.Strategies)
                {
                    // A strategy element without a type is treated as a configuration error. It
                    // fails the whole call instead of being skipped.
                    if (element.Type == null)
                    {
                        throw new System.Configuration.ConfigurationErrorsException(String.Format("Could not retrieve {0} type.", element.Name));
                    }

                    try
                    {
                        // If they specify the assembly, we need to use Type.GetType. If not,
                        // we will use the BuildManager.
                        if (element.Type.Contains(","))
                        {
                            // A comma means an assembly-qualified name such as "Ns.Type,
                            // Assembly". Type.GetType can resolve that from the named assembly.
                            objectType = Type.GetType(element.Type, true);
                        }
                        else
                        {
                            // A bare type name has no assembly to search. BuildManager also looks
                            // through the web application's referenced and App_Code assemblies,
                            // which Type.GetType alone would not search.
                            objectType = System.Web.Compilation.BuildManager.GetType(element.Type, true);
                        }
                    }
                    catch (TypeLoadException)
                    {
                        // Only TypeLoadException is caught and logged. Other failures from either
                        // resolver, such as a missing assembly file, are not caught here and leave
                        // the method.
                        EkException.WriteToEventLog(string.Format("Could not load the {0} implementation from the configuration file", element.Type), System.Diagnostics.EventLogEntryType.Error);
                    }

                    // Every configured type must have a public parameterless constructor and be
                    // assignable to T. Otherwise the call throws, here or at the cast.
                    strategy = (T)Activator.CreateInstance(objectType);

                    // Duplicates are detected by full type name, not by reference. A configured
                    // strategy of the same type as a built-in one is dropped, and the built-in
                    // instance keeps its earlier position. For example, listing
                    // SearchContentStrategy under "Content" adds nothing.
                    if (!strategies.Exists(match => match.GetType().ToString() == strategy.GetType().ToString()))
                    {
                        strategies.Add(strategy);
                    }
                }
            }

            return strategies;
        }

        /// <summary>
        /// Loads the strategy lists for the built-in assemblies
        /// </summary>
        /// <typeparam name="T">The type to map to</typeparam>
        /// <param name="objectName">The name of the type to map to</param>
        /// <returns>A list of objects for the specified type.</returns>
        public static List<T> GetJallavikStrategyList<T>(string objectName) where T : class
        {
            // An objectName that matches no case returns this list empty, so the caller then gets
            // only configured strategies. Names are matched case-sensitively.
            List<T> strategies = new List<T>();
            // Within each case the order of the Add calls is the order strategies appear in the
            // list. Moving a line changes the order they run in wherever the list is iterated in
            // sequence.
            switch (objectName)
            {
                case "Collection":
                    // Each "as T" yields null when the built-in class does not derive from T. The
                    // null is still added to the list instead of being rejected.
                    strategies.Add(new Extensibility.CmsCollectionStrategy() as T);
                    break;

                case "CommunityGroup":
                    strategies.Add(new Jallavik.Cms.Community.CmsCommunityGroupStrategy() as T);
                    // LoadStrategy resolves by assembly-qualified name with throwOnError set. If
                    // the search strategies assembly is not deployed, building the CommunityGroup
                    // list throws.
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchGroupStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.GroupAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    break;

                case "MessageBoard":
                    strategies.Add(new Jallavik.Cms.Community.CmsMessageBoardStrategy() as T);
                    break;

                case "Tag":
                    strategies.Add(new Jallavik.Cms.Community.CmsTagStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchTagStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "Country":
                    strategies.Add(new Jallavik.Cms.Commerce.CmsCountryStrategy() as T);
                    break;

                case "Region":
                    strategies.Add(new Jallavik.Cms.Commerce.CmsRegionStrategy() as T);
                    break;

                case "Content":
                    // Content strategies are loaded by name at run time rather than by type. This
                    // project then needs no compile-time reference to the Content, Search,
                    // UrlAliasing or BusinessObjects assemblies.
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Content.CmsContentStrategy, Jallavik.Cms.Content"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchContentStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.ContentAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.BusinessObjects.CampaignManagement.CampaignManagementContentStrategy, Jallavik.Cms.BusinessObjects"));

                    // The DxH content strategy is optional. Any failure to find or construct it is
                    // logged, and the Content list is returned without it.
                    try
                    {
                        // No assembly is named, so only BuildManager can find this type, from the
                        // web application's own assemblies.
                        Type ObjectType = System.Web.Compilation.BuildManager.GetType("Jallavik.Cms.Extensions.DxHContentHTMLStrategy", true);
                        strategies.Add(Activator.CreateInstance(ObjectType) as T);
                    }
                    catch (Exception ex)
                    {
                        // Only the exception message is logged, not the stack, and the loop
                        // carries on with the remaining Content strategies.
                        EkException.WriteToEventLog(string.Format("Could not load the DxHContentHTMLStrategy implementation. Error: {0}", ex.Message), System.Diagnostics.EventLogEntryType.Error);
                    }
                    // The auditing strategy is appended last, so it comes after the DxH strategy.
                    // It is added only while ek_cmsauditlogging parses as true. Once it is on, a
                    // missing auditing assembly makes this call throw.
                    if (IsCmsAuditingEnabled) { strategies.Add(LoadStrategy<T>("Cms.Extensions.Auditing.ContentAuditing, Cms.Extensions.Auditing")); }

                    break;

                case "Folder":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsFolderStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchFolderStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.FolderAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    // Folder auditing follows the same ek_cmsauditlogging switch as Content, read
                    // again at this point.
                    if (IsCmsAuditingEnabled) { strategies.Add(LoadStrategy<T>("Cms.Extensions.Auditing.FolderAuditing, Cms.Extensions.Auditing")); }
                    break;

                case "Blog":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Content.CmsBlogStrategy, Jallavik.Cms.Content"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchBlogStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.BlogAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    break;

                case "Forum":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Content.CmsForumStrategy, Jallavik.Cms.Content"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchForumStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "Template":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchTemplateStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.TemplateAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    break;

                case "Taxonomy":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchTaxonomyStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.TaxonomyAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    // The Taxonomy list has no built-in base strategy, only search, aliasing and
                    // the optional auditing strategy.
                    if (IsCmsAuditingEnabled) { strategies.Add(LoadStrategy<T>("Cms.Extensions.Auditing.TaxonomyAuditing, Cms.Extensions.Auditing")); }
                    break;

                case "NotificationPreferenceSetting":
                    strategies.Add(new Extensibility.CmsNotificationPreferenceStrategy() as T);
                    break;

                case "MicroMessage":
                    strategies.Add(new Jallavik.Cms.Community.CmsMicroMessageStrategy() as T);
                    break;

                case "User":
                    // This strategy is always present and comes ahead of search, aliasing and
                    // auditing for users.
                    strategies.Add(new Jallavik.Cms.CmsUserStategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchUserStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.UserAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    if (IsCmsAuditingEnabled) { strategies.Add(LoadStrategy<T>("Cms.Extensions.Auditing.UserAuditing, Cms.Extensions.Auditing")); }
                    break;

                case "WebEvent":
                    strategies.Add(new Jallavik.Cms.CmsWebEventStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchWebEventStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "MetaData":
                    strategies.Add(new Extensibility.CmsMetadataStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchMetaDataStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "Library":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsLibraryStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchLibraryStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.LibraryAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    // AdaptiveLibraryImages is constructed directly, not loaded by name, so it
                    // goes at the end of the Library list.
                    strategies.Add(new Jallavik.Cms.Extensibility.AdaptiveLibraryImages() as T);
                    break;

                case "Locale":
                    // The landing-page strategy is the only built-in strategy for "Locale".
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.BusinessObjects.CampaignManagement.LandingPageLocaleStrategy, Jallavik.Cms.BusinessObjects"));
                    break;

                case "LocalizationObject":
                    strategies.Add(new Jallavik.Cms.BusinessObjects.Localization.AutoMachineTranslate() as T);
                    break;

                case "XmlConfiguration":
                    strategies.Add(new Jallavik.Cms.ObjectStrategies.Implementations.XmlConfiguration.CmsXmlConfigurationStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchXmlConfigurationStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "CatalogEntry":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchCatalogEntryStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.CatalogEntryAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    break;

                case "UrlAliasing":
                    // The four aliasing-related strategies are added in a fixed order, and a
                    // missing UrlAliasing or Search assembly stops the whole list.
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.RegExAliasStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.AliasConfigurationStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchUrlAliasingStrategy, Jallavik.Cms.Search.Strategies"));
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Settings.UrlAliasing.Strategies.AliasSettingsStrategy, Jallavik.Cms.Settings.UrlAliasing.Strategies"));
                    break;

                case "QueryStrategy":
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchAnalyticsQueryStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "CustomProperty":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsCustomPropertyStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchCustomPropertyStrategy, Jallavik.Cms.Search.Strategies"));
                    break;
                // A case with no blank line before it is still separate: each case ends in break,
                // so no case falls through to the next.
                case "Permission":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsPermissionStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchPermissionStrategy, Jallavik.Cms.Search.Strategies"));
                    break;
                case "Task":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsTaskStrategy() as T);
                    break;

                case "TaskCategory":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsTaskCategoryStrategy() as T);
                    break;

                case "UserGroup":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsUserGroupStrategy() as T);
                    break;

                case "UserCustomProperty":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsUserCustomPropertyStrategy() as T);
                    strategies.Add(LoadStrategy<T>("Jallavik.Cms.Search.Strategies.SearchUserPropertyStrategy, Jallavik.Cms.Search.Strategies"));
                    break;

                case "TodoList":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsTodoListStrategy() as T);
                    break;

                case "CmsMessage":
                    strategies.Add(new Extensibility.Cms_CmsMessageStrategy() as T);
                    break;

                case "NotificationAgentSetting":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsNotificationAgentSettingStrategy() as T);
                    break;

                case "UserNotificationSetting":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsUserNotificationSettingStrategy() as T);
                    break;

                case "CmsMessageType":
                    strategies.Add(new Jallavik.Cms.Extensibility.Cms_CmsMessageTypeStrategy() as T);
                    break;

                case "TaxonomyItem":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsTaxonomyItemStrategy() as T);
                    break;

                case "Activity":
                    strategies.Add(new Extensibility.CmsActivityStrategy() as T);
                    break;

                case "ActivityComment":
                    strategies.Add(new Extensibility.CmsActivityCommentStrategy() as T);
                    break;

                case "ContentRating":
                    strategies.Add(new Extensibility.CmsContentRatingStrategy() as T);
                    break;

                case "Flag":
                    strategies.Add(new Extensibility.CmsFlagStrategy() as T);
                    break;

                case "Friends":
                    strategies.Add(new Jallavik.Cms.ObjectStrategies.Implementations.Community.CmsFriendsStrategy() as T);
                    break;

                case "FriendsTaxonomy":
                    strategies.Add(new Jallavik.Cms.ObjectStrategies.Implementations.Community.CmsFriendsTaxonomyStrategy() as T);
                    break;

                case "Favorite":
                    strategies.Add(new Extensibility.CmsFavoriteStrategy() as T);
                    break;

                case "FavoriteTaxonomy":
                    strategies.Add(new Extensibility.CmsFavoriteTaxonomyStrategy() as T);
                    break;

                case "Rating":
                    strategies.Add(new Extensibility.CmsRatingStrategy() as T);
                    break;

                case "Menu":
                    strategies.Add(new Jallavik.Cms.Extensibility.CmsMenuStrategy() as T);
                    if (IsCmsAuditingEnabled) { strategies.Add(LoadStrategy<T>("Cms.Extensions.Auditing.MenuAuditing, Cms.Extensions.Auditing")); }
                    break;

                case "Role":
                    strategies.Add(new Extensibility.CmsRoleStrategy() as T);
                    break;

                case "DeviceBreakpoint":
                    // Both breakpoint strategies are built in, the generic one before the assign
                    // one.
                    strategies.Add(new Extensibility.GenericPreviewDeviceBreakpointStrategy() as T);
                    strategies.Add(new Extensibility.AssignPreviewDeviceBreakpointStrategy() as T);
                    break;

                case "ESyncNotification":
                    // This is loaded from the Sync search assembly, not the Cms one. Without that
                    // assembly the ESyncNotification list cannot be built.
                    strategies.Add(LoadStrategy<T>("Jallavik.Sync.Search.Strategies.ESyncSearchStrategy, Jallavik.Sync.Search.Strategies"));
                    break;
                case "Form":
                    // The DxH form strategy is optional. A lookup or construction failure is
                    // logged and the Form list is returned empty.
                    try
                    {
                        // As with the DxH content strategy, the name carries no assembly, so
                        // resolution relies on BuildManager.
                        Type ObjectType = System.Web.Compilation.BuildManager.GetType("Jallavik.Cms.Extensions.DxHFormStrategy", true);
                        strategies.Add(Activator.CreateInstance(ObjectType) as T);
                     }
                    catch (Exception ex)
                    {
                         EkException.WriteToEventLog(string.Format("Could not load the DxHFormStrategy implementation. Error: {0}", ex.Message), System.Diagnostics.EventLogEntryType.Error);
                     }
                    break;
            }

            // The list is newly built on every call, so callers get fresh strategy instances each
            // time.
            return strategies;
        }

        /// <summary>
        /// Both lookup and construction throw on failure: a missing type gives TypeLoadException or
        /// FileNotFoundException, and a wrong base type gives InvalidCastException. A bad built-in
        /// name fails the whole list.
        /// </summary>
        private static T LoadStrategy<T>(string typeName)
        {
            // The type needs a public parameterless constructor; Activator.CreateInstance throws
            // MissingMethodException otherwise.
            return (T)Activator.CreateInstance(System.Type.GetType(typeName, true));
        }
        #endregion

        #region GetMessageFormatters()
        /// <summary>
        /// Gets the list of built-in message formatters
        /// </summary>
        /// <returns>A list of message formatters</returns>
        public static List<Messaging.MessageFormatting.MessageFormatter> GetMessageFormatters()
        {
            // A new list of new formatter instances is built on every call, in a fixed order:
            // user, system, content, community group, micro message, blog, message board,
            // discussion topic, web event.
            List<Messaging.MessageFormatting.MessageFormatter> messageFormatters = new List<Messaging.MessageFormatting.MessageFormatter>();

            Messaging.MessageFormatting.MessageFormatter messageFormatter;
            // Every formatter is resolved with throwOnError set. If any one of these assemblies is
            // missing, no formatters are returned at all.
            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.User.UserMessageFormatter, Jallavik.Cms.User", true));
            messageFormatters.Add(messageFormatter);

            // System, content, blog and discussion-topic formatters all come from the
            // BusinessObjects assembly, although their namespaces say Core.
            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Core.System.SystemMessageFormatter, Jallavik.Cms.BusinessObjects", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Core.Content.ContentMessageFormatter, Jallavik.Cms.BusinessObjects", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Messaging.MessageFormatting.CommunityGroupMessageFormatter, Jallavik.Cms.Community", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Messaging.MessageFormatting.MicroMessageMessageFormatter, Jallavik.Cms.Community", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Core.Content.BlogMessageFormatter, Jallavik.Cms.BusinessObjects", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Messaging.MessageFormatting.MessageBoardMessageFormatter, Jallavik.Cms.Community", true));
            messageFormatters.Add(messageFormatter);

            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Core.Content.DiscussionTopicMessageFormatter, Jallavik.Cms.BusinessObjects", true));
            messageFormatters.Add(messageFormatter);

            // The web event formatter lives in the WebCalendar assembly. That assembly must be
            // deployed for any formatter list to be built.
            messageFormatter = (Messaging.MessageFormatting.MessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.Content.Calendar.WebEventMessageFormatter, Jallavik.Cms.WebCalendar", true));
            messageFormatters.Add(messageFormatter);

            return messageFormatters;
        }
        #endregion

        #region Recipients

        /// <summary>
        /// Recipient formatting uses a new UserMessageFormatter instance, the same type as the
        /// first entry in GetMessageFormatters. The cast fails if that type stops implementing
        /// IRecipientMessageFormatter.
        /// </summary>
        public static Messaging.MessageFormatting.IRecipientMessageFormatter GetRecipientMesageFormatter()
        {
            // This is resolved by name on every call, so each caller gets its own formatter
            // instance.
            return (Messaging.MessageFormatting.IRecipientMessageFormatter)Activator.CreateInstance(Type.GetType("Jallavik.Cms.User.UserMessageFormatter, Jallavik.Cms.User", true));
        }

        #endregion

        #endregion //Methods

    }
}
