/*
 * Manages URL alias rules for the current request. A rule is a stored configuration of one rule
 * type plus a replacement-character map. Every write method first requires aliasing to be enabled
 * and the user to hold admin permissions, and otherwise does nothing or returns its input
 * unchanged; reads check only the aliasing flag. Writes follow one order: type-specific
 * validation, a before-hook on every UrlAliasing strategy, the DAL save, an after-hook, then cache
 * invalidation. Update and Delete start from GetItem, so they work from the stored rule after read
 * validation.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Commerce;
    using Jallavik.Cms.Content;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Interfaces.Context;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.Dal;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
    using Jallavik.Cms.Settings.UrlAliasing.Validation;
    using Jallavik.Cms.Site;
    using Jallavik.Cms.UrlAliasing;
    using Jallavik.Cms.User;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Web;

    using Jallavik.Cms;
    using Jallavik.Cms.DataIO;

    public class AliasRuleProvider : CmsBusinessObject, IAliasRuleManager
    {
        /// <summary>
        /// Obtained from ObjectFactory when the instance is constructed; in this class it is used
        /// only to invalidate cache keys and segments.
        /// </summary>
        public Jallavik.Cms.Caching.ICacheManager cachemanager = ObjectFactory.GetCacheManager();

        #region Constructors

        /// <summary>
        /// Only the constructor taking request information is public. Instances created outside
        /// this class therefore always carry the RequestInformation that the permission checks,
        /// validators and DAL objects read.
        /// </summary>
        private AliasRuleProvider()
        {

        }

        /// <summary>
        /// Per-rule cache key: configId 42 gives "urlAliasConfigData:42". Update and Delete
        /// invalidate it by the rule id.
        /// </summary>
        private static string GetCacheKey(long configId)
        {
            return "urlAliasConfigData:" + configId.ToString();
        }
        public AliasRuleProvider(EkRequestInformation requestInformation)
            : base(requestInformation)
        {

        }
        #endregion
        #region Private Members

        private AliasConfigurationDal _aliasConfigDal;
        /// <summary>
        /// Created on first use with this instance's request information and reused afterwards, so
        /// every call on one provider shares one DAL object.
        /// </summary>
        private AliasConfigurationDal AliasConfigDal
        {
            get
            {
                if (_aliasConfigDal == null)
                {
                    _aliasConfigDal = new AliasConfigurationDal(this.RequestInformation);
                }
                return (_aliasConfigDal);
            }
        }

        private ReplacementCharacterDal _replacementCharacterDal;
        private ReplacementCharacterDal ReplacementCharacterDal
        {
            get
            {
                if (_replacementCharacterDal == null)
                {
                    _replacementCharacterDal = new ReplacementCharacterDal(this.RequestInformation);
                }
                return (_replacementCharacterDal);
            }
        }

        private static List<UrlAliasingStrategy> _strategies;
        /// <summary>
        /// Static, so the list is fetched from the object factory on the first access in the
        /// process. It is then shared by every provider instance and never reloaded.
        /// </summary>
        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }

        #endregion

        #region IAliasRuleManager Members

        /// <summary>
        /// When aliasing is off or the user lacks admin rights, returns the input unchanged and
        /// saves nothing. Otherwise returns the saved rule with its merged character map.
        /// </summary>
        public AliasRuleData Add(AliasRuleData config)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                IReplacementCharacterManager replacementCharacterManager = ObjectFactory.GetReplacementCharacterManager(this.RequestInformation);
                IAliasRuleValidator validRule = AliasRuleValidatorFactory.Create(config.Type);
                // Create mode has no previous rule, hence null. The validator's result replaces
                // config, so whatever it returns is what gets saved.
                config = validRule.validate(null, config, EkEnumeration.CRUDMode.Create, this.RequestInformation);

                OnBeforeAddConfiguration(config);

                // Must come before the character handling below, because the defaults lookup and
                // the ConfigId stamping both use the Id of the saved rule.
                config = this.AliasConfigDal.Save(config);

                List<ReplacementCharacter> defaultCharacters = replacementCharacterManager.getDefault(config.Id);
                if (config.ReplacementCharacterMap == null)
                {
                    config.ReplacementCharacterMap = new List<ReplacementCharacter>();
                }

                // Defaults only fill gaps: a default is added when no existing mapping has the
                // same MatchCharacter, so caller mappings win. Example: the caller maps '&' and
                // the defaults cover '&' and ' ', so only the ' ' default is appended.
                foreach (ReplacementCharacter c in defaultCharacters)
                {
                    if (config.ReplacementCharacterMap.Find(y => y.MatchCharacter == c.MatchCharacter) == null)
                    {
                        config.ReplacementCharacterMap.Add(c);
                    }
                }

                // Stamps every mapping, caller-supplied ones included, with the saved rule's Id
                // before they are validated and saved.
                config.ReplacementCharacterMap.ForEach(x => { x.ConfigId = config.Id; });

                IReplacementCharacterValidator validReplacementChar = ObjectFactory.GetReplacementCharacterValidator(this.RequestInformation);
                config.ReplacementCharacterMap = validReplacementChar.validate(config.ReplacementCharacterMap, EkEnumeration.CRUDMode.Create);

                this.ReplacementCharacterDal.Save(config.ReplacementCharacterMap);

                OnAfterAddConfiguration(config);

                // Only the shared NonAlias segment is cleared here; no per-rule key or rule
                // segment is invalidated.
                cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            }
            return config;
        }

        public AliasRuleData Update(AliasRuleData config)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                IAliasRuleValidator validRule = AliasRuleValidatorFactory.Create(config.Type);

                // Loaded through GetItem, so prevData carries its stored character map and has
                // passed read validation. It is the baseline for both the mapping comparison and
                // the enable/disable decision.
                AliasRuleData prevData = GetItem(config.Id);
                bool charmappingChanged = false;

                config = validRule.validate(prevData, config, EkEnumeration.CRUDMode.Update, this.RequestInformation);

                // Manual rules skip the mapping comparison, so their map is neither replaced nor
                // saved below.
                if (config.Type != EkEnumeration.AliasRuleType.Manual)
                {
                    IReplacementCharacterValidator validReplacementChar = ObjectFactory.GetReplacementCharacterValidator(this.RequestInformation);
                    config.ReplacementCharacterMap = validReplacementChar.validate(config.ReplacementCharacterMap, EkEnumeration.CRUDMode.Update);
                    if (config.ReplacementCharacterMap != null)
                    {
                        // The mapping counts as changed when the sizes differ, or when some new
                        // entries have no match in the stored list under
                        // ReplacementCharacterComparer. Example: stored 3, new 3 with one
                        // different; the intersection yields 2, and 2 != 3, so it is changed.
                        // Intersect returns distinct elements, so duplicates in the new list also
                        // mark it changed.
                        if (config.ReplacementCharacterMap.Count != prevData.ReplacementCharacterMap.Count)
                        {
                            charmappingChanged = true;
                        }
                        else
                        {

                            if (config.ReplacementCharacterMap.Intersect(prevData.ReplacementCharacterMap, new ReplacementCharacterComparer()).Count() != config.ReplacementCharacterMap.Count)
                            {
                                charmappingChanged = true;
                            }
                        }
                    }
                    // An unchanged or null validated mapping falls back to the stored map. The
                    // rule then returns with the mapping already persisted, and no map save
                    // happens.
                    if (!charmappingChanged)
                    {
                        config.ReplacementCharacterMap = prevData.ReplacementCharacterMap;
                    }
                }

                // At most one of these two flags is true. Toggling IsEnabled picks the enable or
                // disable path; the plain update path with its update hooks runs only when the
                // flag is unchanged. Both toggle paths save the rule and save the map only if it
                // changed. They then switch the rule's aliases on or off through EnableAliases or
                // DisableAliases, which repeat the permission checks and clear the rule segment.
                bool enableConfiguration = (prevData.IsEnabled != config.IsEnabled) && (config.IsEnabled);
                bool disableConfiguration = (prevData.IsEnabled != config.IsEnabled) && (!config.IsEnabled);

                if (enableConfiguration)
                {
                    OnBeforeEnableConfiguration(config);

                    this.AliasConfigDal.Save(config);
                    if ((config.Type != EkEnumeration.AliasRuleType.Manual) && (charmappingChanged))
                    {
                        ReplacementCharacterDal.Save(config.ReplacementCharacterMap);
                    }
                    this.EnableAliases(config.Id);

                    OnAfterEnableConfiguration(config);
                }
                if (disableConfiguration)
                {
                    OnBeforeDisableConfiguration(config);

                    this.AliasConfigDal.Save(config);
                    if ((config.Type != EkEnumeration.AliasRuleType.Manual) && (charmappingChanged))
                    {
                        ReplacementCharacterDal.Save(config.ReplacementCharacterMap);
                    }
                    this.DisableAliases(config.Id);

                    OnAfterDisableConfiguration(config);
                }
                if (!(enableConfiguration || disableConfiguration))
                {
                    OnBeforeUpdateConfiguration(prevData, config);

                    config = this.AliasConfigDal.Save(config);
                    if ((config.Type != EkEnumeration.AliasRuleType.Manual) && (charmappingChanged))
                    {
                        ReplacementCharacterDal.Save(config.ReplacementCharacterMap);
                    }

                    OnAfterUpdateConfiguration(prevData, config);
                }
                // These three invalidations run whichever path ran, keyed on the stored rule's Id:
                // the per-rule key, the rule's segment and the shared NonAlias segment.
                cachemanager.Invalidate(GetCacheKey(prevData.Id));
                cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", prevData.Id));
                cachemanager.InvalidateCacheSegment("Segment:Jallavik:UrlAliasing:NonAlias");
            }
            return config;
        }

        /// <summary>
        /// Does nothing without aliasing enabled and admin rights. The rule is loaded and passed
        /// through Remove validation before the hooks and the DAL delete. Cache entries are cleared
        /// only after the delete returns.
        /// </summary>
        public void Delete(long Id)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                AliasRuleData config = GetItem(Id);
                IAliasRuleValidator validRule = AliasRuleValidatorFactory.Create(config.Type);
                config = validRule.validate(null, config, EkEnumeration.CRUDMode.Remove, this.RequestInformation);
                OnBeforeDeleteConfiguration(config);
                this.AliasConfigDal.Delete(Id);
                OnAfterDeleteConfiguration(config);
                cachemanager.Invalidate(GetCacheKey(config.Id));
                cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", config.Id));
            }
        }

        /// <summary>
        /// This method and the two after it each make one DAL call for one rule id, then clear that
        /// rule's segment. For example, ConfigId 42 clears
        /// "Segment:Jallavik:UrlAliasing:Rule:ID:42".
        /// </summary>
        public void DeleteAliases(long ConfigId)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                AliasConfigDal.DeleteAliases(ConfigId);
                cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
            }
        }

        public void DisableAliases(long ConfigId)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                AliasConfigDal.DisableAliases(ConfigId);
                cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
            }
        }

        public void EnableAliases(long ConfigId)
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                AliasConfigDal.EnableAliases(ConfigId);
                cachemanager.InvalidateCacheSegment(string.Format("Segment:Jallavik:UrlAliasing:Rule:ID:{0}", ConfigId));
            }
        }

        /// <summary>
        /// Checks only the aliasing flag, not admin rights, and returns null when aliasing is off.
        /// </summary>
        public AliasRuleData GetItem(long Id)
        {
            string cacheKey = GetCacheKey(Id);
            IReplacementCharacterManager replacementCharacterManager = ObjectFactory.GetReplacementCharacterManager(this.RequestInformation);
            AliasRuleData config = null;
            if (Utilities.isAliasingEnabled(this.RequestInformation))
            {
                config = this.AliasConfigDal.GetItem(Id);
                // A config with Id 0 from the DAL is returned as it is, without a character map or
                // read validation.
                if (config.Id != 0)
                {
                    config.ReplacementCharacterMap = replacementCharacterManager.GetList(Id);

                    IAliasRuleValidator validRule = AliasRuleValidatorFactory.Create(config.Type);
                    config = validRule.validate(null, config, EkEnumeration.CRUDMode.Read, this.RequestInformation);
                }
            }
            return config;
        }

        /// <summary>
        /// Returns an empty list when aliasing is off. Listed rules get their character maps, but
        /// unlike GetItem they get no read validation.
        /// </summary>
        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            IReplacementCharacterManager replacementCharacterManager = ObjectFactory.GetReplacementCharacterManager(this.RequestInformation);
            List<AliasRuleData> configList = new List<AliasRuleData>();
            if (Utilities.isAliasingEnabled(this.RequestInformation))
            {

                CriteriaFilterGroup<AliasRuleProperty> cfgroup = new CriteriaFilterGroup<AliasRuleProperty>();
                cfgroup.AddFilter(AliasRuleProperty.IsDeleted, CriteriaFilterOperator.EqualTo, false);
                cfgroup.Condition = LogicalOperation.And;
                // Appended to the caller's criteria object, so reusing one criteria object across
                // calls adds another IsDeleted filter group each time.
                criteria.FilterGroups.Add(cfgroup);
                configList = this.AliasConfigDal.GetList(criteria);
                if ((configList != null) && (configList.Count > 0))
                {

                    foreach (AliasRuleData config in configList)
                    {
                        config.ReplacementCharacterMap = replacementCharacterManager.GetList(config.Id);
                    }
                }
            }
            return configList;
        }

        /// <summary>
        /// Only Taxonomy and User are handled. Any other type, or a failed gate, yields an empty
        /// list. User lookups pass -1 in place of the language id.
        /// </summary>
        public List<AliasRuleData> GetList(long SourceId, EkEnumeration.AliasRuleType type, long siteId, int languageId)
        {
            List<AliasRuleData> returnList = new List<AliasRuleData>();

            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                switch (type)
                {
                    case EkEnumeration.AliasRuleType.Taxonomy:
                        returnList = this.AliasConfigDal.GetAliasConfigurationByChild(SourceId, type, siteId, languageId);
                        break;
                    case EkEnumeration.AliasRuleType.User:
                        returnList = this.AliasConfigDal.GetAliasConfigurationByChild(SourceId, type, siteId, -1);
                        break;
                }
            }

            return returnList;
        }

        /// <summary>
        /// Disables every rule through the DAL and then deletes all aliases through the alias
        /// manager. No cache invalidation happens here.
        /// </summary>
        public void DisableAll()
        {
            if (Utilities.isAliasingEnabled(this.RequestInformation) && Utilities.HasAdminPermissions(this.RequestInformation))
            {
                this.AliasConfigDal.DisableAll();
                ObjectFactory.GetAliasManager(this.RequestInformation).DeleteAll();
            }
        }
        #endregion
        #region Events

        /// <summary>
        /// Each hook below walks the shared strategy list in order and gives every strategy its own
        /// new CmsEventArgs, which is never read back. An exception from a before-hook propagates
        /// out of the calling method before the DAL is touched.
        /// </summary>
        private void OnBeforeAddConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnBeforeAddAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnAfterAddConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnAfterAddAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnBeforeUpdateConfiguration(AliasRuleData oldData, AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnBeforeUpdateAliasRule(oldData, data, new CmsEventArgs());
            }
        }

        private void OnAfterUpdateConfiguration(AliasRuleData oldData, AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnAfterUpdateAliasRule(oldData, data, new CmsEventArgs());
            }
        }

        private void OnBeforeDeleteConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnBeforeDeleteAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnAfterDeleteConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnAfterDeleteAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnBeforeDisableConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnBeforeDisableAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnAfterDisableConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnAfterDisableAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnBeforeEnableConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnBeforeEnableAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnAfterEnableConfiguration(AliasRuleData data)
        {
            foreach (var strategy in AliasRuleProvider.Strategies)
            {
                strategy.OnAfterEnableAliasRule(data, new CmsEventArgs());
            }
        }
        #endregion
    }
}
