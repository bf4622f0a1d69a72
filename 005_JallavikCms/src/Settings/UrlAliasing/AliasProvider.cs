/*
 * Manages URL alias records. Every add, update, delete and single read passes the record through a
 * validator chosen by its alias type. Each write is wrapped in before and after hooks on the
 * registered URL aliasing strategies, and a delete or update then clears the affected cache
 * entries. Lookups resolve an incoming URL to a target through the data access layer, using a
 * language fallback when the site's alias settings enable it. A data access object is created on
 * first use for each instance, while the strategy list is static and shared by all instances.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    #region using

    using System;

    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Settings.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Dal;
    using Jallavik.Cms.Settings.UrlAliasing.Validation;
    using Collection = System.Collections.Generic;

    #endregion using

    public class AliasProvider : CmsBusinessObject, IAliasManager
    {
        #region Fields

        #region Backing Fields

        /// <summary>
        /// Created lazily by AliasDal, so each provider instance gets its own data access object,
        /// built from that instance's request information.
        /// </summary>
        private Dal.AliasMappingDal _aliasDal;

        /// <summary>
        /// Static, so it is shared by every provider instance and loaded only once through the
        /// Strategies property.
        /// </summary>
        private static Collection.List<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy> _strategies;

        /// <summary>
        /// Builds the cache key for one alias record; for example, id 42 yields
        /// "urlAliasMappingData:42".
        /// </summary>
        private static string GetCacheKey(long aliasId)
        {
            return string.Concat("urlAliasMappingData:", aliasId.ToString());
        }

        #endregion

        /// <summary>
        /// Created when the instance is constructed. Add, Update and Delete use it to invalidate
        /// entries after the database write.
        /// </summary>
        public Caching.ICacheManager cachemanager = ObjectFactory.GetCacheManager();

        #endregion

        #region Constructor

        /// <summary>
        /// Private, so outside code must supply request information through the public constructor.
        /// </summary>
        private AliasProvider()
            : base()
        {
        }

        /// <summary>
        /// Initializes a new instance of the AliasProvider class.
        /// </summary>
        public AliasProvider(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion Constructor

        #region Properties

        private AliasMappingDal AliasDal
        {
            get
            {
                // Built on first access rather than in the constructor, so RequestInformation from
                // the base class is already available.
                if (_aliasDal == null)
                {
                    _aliasDal = new AliasMappingDal(RequestInformation);
                }

                return _aliasDal;
            }
        }

        private static Collection.List<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy> Strategies
        {
            get
            {
                // The list is fetched once under the "UrlAliasing" key. Later calls reuse it for
                // as long as the returned value is not null.
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }
        #endregion Properties

        #region EventHandling Methods - Called via the Strategy Interface

        /// <summary>
        /// This will handle all post strategy cache invalidation
        /// </summary>
        private void InvalidateAliasCache(long theAliasId, long theAliasTargetId, Common.EkEnumeration.TargetType theAliasTargetType, int theLanguageId)
        {
            // invalidate item
            cachemanager.Invalidate(GetCacheKey(theAliasId));

            // Invalidate Host against the given Alias's target and default configured language
            cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:AliasData:ObjectId:{0}:ObjectType:{1}:LanguageID:{2}", theAliasTargetId, theAliasTargetType, theLanguageId));

        }

        #endregion EventHandling Methods - Called via the Strategy Interface

        #region Public Methods

        /// <summary>
        /// Validates in Create mode before the before-add hooks run, so strategies see the
        /// validated record. An exception thrown by a hook stops the method before Save is reached.
        /// </summary>
        public AliasData Add(AliasData data)
        {
            data = AliasDataValidatorFactory.Create(data.Type, RequestInformation).validate(null, data, Common.EkEnumeration.CRUDMode.Create);
            OnBeforeAddAlias(data);
            AliasDal.Save(data);
            // Reloads the saved record by id, which applies Read-mode validation. The after-add
            // hooks and the caller therefore receive the stored state rather than the input
            // object.
            data = GetItem(data.Id);
            OnAfterAddAlias(data);
            // Invalidate Non Alias in case new alias is inserted
            this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            return data;
        }

        /// <summary>
        /// Chooses one of three hook pairs by comparing IsEnabled on the stored and incoming
        /// records. For example, a change from false to true gives isModeEnabled = 1 and
        /// isModeDisabled = 0, so only the enable hooks run. If IsEnabled is unchanged, both values
        /// are 0 and the update hooks run instead.
        /// </summary>
        public AliasData Update(AliasData data)
        {
            IAliasDataValidator validator = AliasDataValidatorFactory.Create(data.Type, RequestInformation);
            // The stored record must be read before validation, because the Update-mode validator
            // receives it as the old value.
            AliasData oldAliasData = this.GetItem(data.Id); // Fetch existing aliasData from the Database for comparison
            data = validator.validate(oldAliasData, data, Common.EkEnumeration.CRUDMode.Update);
            int isModeEnabled = (oldAliasData.IsEnabled == data.IsEnabled) ? 0 : (data.IsEnabled) ? 1 : 0;
            int isModeDisabled = (oldAliasData.IsEnabled == data.IsEnabled) ? 0 : (!data.IsEnabled) ? 1 : 0;
            data = validator.validate(null, data, Common.EkEnumeration.CRUDMode.Create);
            // The three branches exclude one another, so Save runs exactly once for each call.
            if (isModeEnabled != 0)
            {
                this.OnBeforeEnableAlias(data);
                AliasDal.Save(data);
                this.OnAfterEnableAlias(data);
            }
            if (isModeDisabled != 0)
            {
                this.OnBeforeDisableAlias(data);
                AliasDal.Save(data);
                this.OnAfterDisableAlias(data);
            }
            if (isModeEnabled == 0 && isModeDisabled == 0)
            {
                this.OnBeforeUpdateAlias(data);
                AliasDal.Save(data);
                this.OnAfterUpdateAlias(data);
            }

            // Invalidate changed Alias individually
            this.InvalidateAliasCache(oldAliasData.Id, oldAliasData.TargetId, oldAliasData.TargetType, oldAliasData.LanguageId);

            // Invalidate Non Alias in case new alias is inserted
            this.cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");

            return data;
        }

        /// <summary>
        /// Loads the record through the factory-supplied alias manager first, so the validator and
        /// hooks receive the full record rather than only its id.
        /// </summary>
        public void Delete(long AliasId)
        {
            AliasData data = ObjectFactory.GetAliasManager(RequestInformation).GetItem(AliasId);
            data = AliasDataValidatorFactory.Create(data.Type, RequestInformation).validate(null, data, Common.EkEnumeration.CRUDMode.Delete);
            OnBeforeDeleteAlias(data);
            AliasDal.Delete(AliasId);
            OnAfterDeleteAlias(data);
            // Invalidate changed Alias individually
            this.InvalidateAliasCache(data.Id, data.TargetId, data.TargetType, data.LanguageId);
        }

        /// <summary>
        /// Removes every alias mapping.
        /// </summary>
        public void DeleteAll()
        {
            AliasDal.DeleteAll();
        }

        /// <summary>
        /// The site id comes from the URL's host, and only the alias part of the URL is looked up.
        /// </summary>
        public AliasData GetTarget(Uri url, long LanguageId)
        {
            long siteId = Utilities.GetSiteId(Utilities.GetHost(url));
            string alias = Utilities.GetAliasPart(url, false);
            AliasData result = new AliasData();
            /* If alias fallback is enabled, first try the requested language, then fallback.  If alias fallback
             * is disabled, just use the given language. */
            var siteAliasSettingsManager = ObjectFactory.GetAliasSettingsManager(RequestInformation);
            // The site setting decides whether the data access layer may fall back to another
            // language when no alias exists for LanguageId.
            if (siteAliasSettingsManager.Get(siteId).IsAliasFallbackEnabled)
            {
                result = this.AliasDal.GetTargetWithFallback(alias, siteId, LanguageId);
            }
            else
            {
                result = this.AliasDal.GetTarget(alias, siteId, LanguageId);
            }

            return result;
        }

        public AliasData GetItem(long Id)
        {
            AliasData aliasData = this.AliasDal.GetItem(Id);
            aliasData = AliasDataValidatorFactory.Create(aliasData.Type, RequestInformation).validate(null, aliasData, Common.EkEnumeration.CRUDMode.Read);
            return aliasData;
        }

        /// <summary>
        /// Returns an empty list, not null, when aliasing is disabled, so callers can iterate
        /// without checking.
        /// </summary>
        public Collection.List<AliasData> GetList(AliasCriteria criteria)
        {
            Collection.List<AliasData> list = new Collection.List<AliasData>();
            if (Utilities.isAliasingEnabled())
            {
                list = AliasDal.GetList(criteria);
            }
            
            return list;
        }

        /// <summary>
        /// Explicit interface member that forwards to GetList. The ref criteria is never
        /// reassigned, so the caller's reference is left unchanged.
        /// </summary>
        Collection.List<AliasData> IAliasManager.GetListRef(ref AliasCriteria criteria) { return GetList(criteria); }

        /// <summary>
        /// Only Content lookups use LanguageId; Group and User aliases are found by target id
        /// alone. Any other target type returns the empty AliasData created below.
        /// </summary>
        public AliasData GetAlias(long TargetId, int LanguageId, Common.EkEnumeration.TargetType targetType)
        {
            AliasData Alias = new AliasData();

            switch (targetType)
            {
                case Common.EkEnumeration.TargetType.Content:
                    Alias = this.AliasDal.GetContentAlias(TargetId, LanguageId);
                    break;

                case Common.EkEnumeration.TargetType.Group:
                    Alias = this.AliasDal.GetGroupAlias(TargetId);
                    break;

                case Common.EkEnumeration.TargetType.User:
                    Alias = this.AliasDal.GetUserAlias(TargetId);
                    break;
            }

            return Alias;
        }

        /// <summary>
        /// Target types other than Content, Group and User fall through the switch without any
        /// write.
        /// </summary>
        public void SetDefault(long TargetId, int LanguageId, Common.EkEnumeration.TargetType targetType, long defaultAliasId)
        {
            switch (targetType)
            {
                case Common.EkEnumeration.TargetType.Content:
                    this.AliasDal.SetDefaultContentAlias(TargetId, LanguageId, defaultAliasId);
                    break;

                case Common.EkEnumeration.TargetType.Group:
                    this.AliasDal.SetDefaultGroupAlias(TargetId, defaultAliasId);
                    break;

                case Common.EkEnumeration.TargetType.User:
                    this.AliasDal.SetDefaultUserAlias(TargetId, defaultAliasId);
                    break;
            }
        }

        /// <summary>
        /// isRestored is passed through unchanged to the data access layer, which handles both the
        /// expire case and the restore case.
        /// </summary>
        public void UpdateAliasForContentExpire(long theTargetId, int theLanguageId, bool isRestored = false)
        {
            this.AliasDal.UpdateAliasForContentExpire(theTargetId, theLanguageId, isRestored);
        }

        /// <summary>
        /// Returns the inverse of Utilities.HasInvalidCharacters for the given name.
        /// </summary>
        public bool IsValidJallavikAlias(string AliasName)
        {
            // Validate it
            if (Utilities.HasInvalidCharacters(AliasName))
            {
                return false;
            }
            else
            {
                return true;
            }
        }

        #endregion Public Methods

        #region Strategy Points

        /// <summary>
        /// Every hook below calls its strategies in list order and gives each one a new
        /// CmsEventArgs. An exception from any strategy propagates to the public method that called
        /// the hook.
        /// </summary>
        private void OnBeforeAddAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnBeforeAddAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnAfterAddAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnAfterAddAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnBeforeUpdateAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnBeforeUpdateAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnAfterUpdateAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnAfterUpdateAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnBeforeDeleteAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnBeforeDeleteAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnAfterDeleteAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnAfterDeleteAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        /// <summary>
        /// The enable and disable hooks are reached only from Update, and only when IsEnabled
        /// changes between the stored and incoming records.
        /// </summary>
        private void OnBeforeEnableAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnBeforeEnableAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnAfterEnableAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnAfterEnableAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnBeforeDisableAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnBeforeDisableAliasData(data, new Extensibility.CmsEventArgs());
            }
        }

        private void OnAfterDisableAlias(AliasData data)
        {
            foreach (ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy Strategy in Strategies)
            {
                Strategy.OnAfterDisableAliasData(data, new Extensibility.CmsEventArgs());
            }
        }
        #endregion Strategy Points
    }
}
