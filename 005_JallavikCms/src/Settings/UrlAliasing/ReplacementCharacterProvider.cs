/*
 * Manages the per-rule lists of replacement characters used in URL aliasing. Each write passes
 * through the factory's validator and is persisted by a data-access object created on first use.
 * Most single-item writes are wrapped in before and after calls to every registered URL-aliasing
 * strategy, so plugins see the affected alias rule around the change. Most public methods act only
 * when aliasing is enabled and the caller has admin permissions; otherwise they return their
 * input, or null, unchanged. Reads fall back to the site-wide default list from the alias
 * settings, and entries that match that list are flagged as defaults.
 */
namespace Jallavik.Cms.Settings.UrlAliasing
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Extensibility;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;
    using Jallavik.Cms.Settings.UrlAliasing.Dal;
    using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
  
    public class ReplacementCharacterProvider : CmsBusinessObject,  IReplacementCharacterManager
    {
        private ReplacementCharacterProvider()
            : base()
        {
        }

        public ReplacementCharacterProvider(EkRequestInformation requestInformation) : base(requestInformation) { }

        private ReplacementCharacterDal _replacementCharacterDal;

        /// <summary>
        /// Created on first access and then reused, so every call on one provider instance shares
        /// one data-access object bound to that instance's RequestInformation.
        /// </summary>
        private ReplacementCharacterDal ReplacementCharacterDal
        {
            get
            {
                if (_replacementCharacterDal == null)
                {
                    _replacementCharacterDal = new ReplacementCharacterDal(RequestInformation);
                }

                return _replacementCharacterDal;
            }

        }

        #region Plugin Methods

        private static List<UrlAliasingStrategy> _strategies;

        /// <summary>
        /// Static, so the factory is asked for the strategy list once, on first use, and that list
        /// is then shared by every instance of this provider.
        /// </summary>
        private static List<UrlAliasingStrategy> Strategies
        {
            get
            {
                if (_strategies == null)
                {
                    _strategies = Jallavik.Cms.ObjectFactory.GetStrategyList<UrlAliasingStrategy>("UrlAliasing");
                }

                return _strategies;
            }
        }

        # endregion Plugin Methods


        /// <summary>
        /// Validates the whole list in Create mode and saves it, returning what Save returns; no
        /// strategy hooks are called on this path.
        /// </summary>
        public List<ReplacementCharacter> Add(List<ReplacementCharacter> characterMap)
        {
            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    characterMap = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(characterMap, EkEnumeration.CRUDMode.Create);
                    IAliasRuleManager ruleProvider = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation);
                    characterMap = ReplacementCharacterDal.Save(characterMap);
                }
            }
            return characterMap;
        }


        public ReplacementCharacter Add(ReplacementCharacter character)
        {
            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    character = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(character, EkEnumeration.CRUDMode.Create);
                    // The character's ConfigId selects the alias rule passed to the strategies,
                    // and the rule is fetched before saving so both hooks receive the same object.
                    AliasRuleData data = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation).GetItem(character.ConfigId);
                    OnBeforeUpdateConfiguration(data);
                    character = ReplacementCharacterDal.Save(character);
                    OnAfterUpdateConfiguration(data);
                }
            }
            return character;
        }
        public ReplacementCharacter Update(ReplacementCharacter character)
        {
            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    // Same flow as the single-item Add, but the validator runs in Update mode.
                    character = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(character, EkEnumeration.CRUDMode.Update);
                    AliasRuleData data = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation).GetItem(character.ConfigId);
                    OnBeforeUpdateConfiguration(data);
                    character = ReplacementCharacterDal.Save(character);
                    OnAfterUpdateConfiguration(data);
                }
            }
            return character;
        }
        public List<ReplacementCharacter> Update(List<ReplacementCharacter> characterMap)
        {
            // A null list is returned untouched. Otherwise the first item's ConfigId picks the
            // alias rule given to the strategies, so the list should hold characters of a single
            // rule.
            if (characterMap != null)
            {
                characterMap = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(characterMap, EkEnumeration.CRUDMode.Update);
                AliasRuleData data = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation).GetItem(characterMap[0].ConfigId);
                OnBeforeUpdateConfiguration(data);
                characterMap = ReplacementCharacterDal.Save(characterMap);
                OnAfterUpdateConfiguration(data);
            }

            return characterMap;
        }
        public void Delete(long Id)
        {
            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    // The stored item is loaded and validated in Delete mode first because its
                    // ConfigId is needed to find the alias rule for the hooks; the deletion itself
                    // goes by Id.
                    ReplacementCharacter character = GetItem(Id);
                    character = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(character, EkEnumeration.CRUDMode.Delete);
                    AliasRuleData data = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation).GetItem(character.ConfigId);
                    OnBeforeUpdateConfiguration(data);
                    ReplacementCharacterDal.Delete(Id);
                    OnAfterUpdateConfiguration(data);
                }
            }
        }
        /// <summary>
        /// Replaces a rule's characters with the defaults. Existing rows for ConfigId are deleted,
        /// then the default list is stamped with ConfigId and saved. The stamped list is returned
        /// rather than Save's result, and null is returned when the checks fail.
        /// </summary>
        public List<ReplacementCharacter> RestoreDefaults(long ConfigId)
        {
            List<ReplacementCharacter> results = null;

            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    Validation.IReplacementCharacterValidator validator = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation);
                    AliasRuleData data = Jallavik.Cms.ObjectFactory.GetAliasRuleManager(RequestInformation).GetItem(ConfigId);
                    OnBeforeUpdateConfiguration(data);
                    ReplacementCharacterDal.DeleteCharacters(ConfigId);
                    results = getDefault(ConfigId);
                    ReplacementCharacterDal.Save(results);
                    OnAfterUpdateConfiguration(data);
                }
            }

            return results;
        }


        public ReplacementCharacter GetItem(long Id)
        {
            ReplacementCharacter result = null;

            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    result = ReplacementCharacterDal.GetItem(Id);
                    // The loaded item passes through the validator in GetItem mode, and the
                    // validator's return value is what the caller receives.
                    result = Jallavik.Cms.ObjectFactory.GetReplacementCharacterValidator(RequestInformation).validate(result, EkEnumeration.CRUDMode.GetItem);
                }
            }

            return result;
        }

        public List<ReplacementCharacter> GetList(long configId)
        {
            List<ReplacementCharacter> results = new List<ReplacementCharacter>();
            // Defaults are read before the checks so they can both fill an empty result and mark
            // matching stored entries.
            List<ReplacementCharacter> defaults = getDefault(configId);


            if (Utilities.isAliasingEnabled())
            {
                if (Utilities.HasAdminPermissions())
                {
                    results = ReplacementCharacterDal.GetList(configId);
                }
            }

            // Results stays the new empty list when the checks fail, so that case and a rule with
            // no stored rows both yield the defaults, each already flagged IsDefault.
            if (results.Count == 0)
            {
                results.AddRange(defaults);
            }
            
            foreach (ReplacementCharacter result in results)
            {
                // Matching uses List.Contains, so it depends on how ReplacementCharacter defines
                // equality.
                if (defaults.Contains(result))
                {
                    result.IsDefault = true;
                }
            }


            return results;
        }

        /// <summary>
        /// Stamps every default with the given configId so the list can be saved or shown under
        /// that rule.
        /// </summary>
        public List<ReplacementCharacter> getDefault(long configId)
        {
            List<ReplacementCharacter> results = getDefault();

            foreach (ReplacementCharacter rule in results)
            {
                rule.ConfigId = configId;
            }

            return results;
        }

        public List<ReplacementCharacter> getDefault()
        {
            // Sets IsDefault on each item of the list held by the current alias settings and
            // returns that same list object.
            List<ReplacementCharacter> results = Jallavik.Cms.ObjectFactory.GetAliasSettingsManager(RequestInformation).Get().DefaultReplaceCharList; 
            foreach (ReplacementCharacter character in results)
            {
                character.IsDefault = true;
            }

            return results;
        }

        /// <summary>
        /// Strategies are called in list order, each with a fresh CmsEventArgs. An exception from
        /// one stops the remaining strategies and the save that follows.
        /// </summary>
        private void OnBeforeUpdateConfiguration(AliasRuleData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnBeforeUpdateAliasRule(data, new CmsEventArgs());
            }
        }

        private void OnAfterUpdateConfiguration(AliasRuleData data)
        {
            foreach (UrlAliasingStrategy strategy in Strategies)
            {
                strategy.OnAfterUpdateAliasRule(data, new CmsEventArgs());
            }
        }

    }

}
