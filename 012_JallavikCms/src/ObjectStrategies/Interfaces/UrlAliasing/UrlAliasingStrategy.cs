/*
 * Extension point for URL aliasing in which a subclass overrides only the hooks it needs, and
 * every other hook stays a no-op. Each change to alias rules, alias entries, redirects, regex
 * aliases and alias settings has a before and an after hook that receive the affected item and the
 * event arguments. The hooks are invoked from outside this class. Nothing here calls them or pairs
 * a before call with its after call.
 */
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;

namespace Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing
{
    using Jallavik.Cms.Extensibility;
    using System;

    /// <summary>
    /// Every hook in this class has an empty body, so an override does not need to call base. Any
    /// effect comes only from the subclass, including anything it records in eventArgs.
    /// </summary>
    public abstract class UrlAliasingStrategy : StrategyBase
    {
        #region AliasRules
        public virtual void OnBeforeAddAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterAddAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// This is one of two update overloads for rules. This one gets only the new rule, and the
        /// overload below also gets the prior state as oldData. The caller decides which of them is
        /// invoked, so an override that reacts to rule updates may need to cover both.
        /// </summary>
        public virtual void OnBeforeUpdateAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeUpdateAliasRule(AliasRuleData oldData, AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateAliasRule(AliasRuleData oldData, AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeDeleteAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDeleteAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Disable and enable hooks receive the whole rule, not just its id.
        /// </summary>
        public virtual void OnBeforeDisableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDisableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeEnableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterEnableAliasRule(AliasRuleData data, CmsEventArgs eventArgs)
        {
        }
        #endregion

        #region AliasData

        /// <summary>
        /// Follows the same before and after pattern as the rule hooks, applied to single AliasData
        /// entries. Here there is only one update overload, and it carries no previous state.
        /// </summary>
        public virtual void OnBeforeAddAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterAddAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeUpdateAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeDeleteAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDeleteAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeDisableAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDisableAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeEnableAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterEnableAliasData(AliasData data, CmsEventArgs eventArgs)
        {
        }
        #endregion

        #region Redirects
        /// <summary>
        /// Redirect hooks match the alias entry hooks one for one: add, update, delete, disable and
        /// enable, each with a before and an after hook.
        /// </summary>
        public virtual void OnBeforeAddRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterAddRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeUpdateRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeDeleteRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDeleteRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeDisableRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDisableRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeEnableRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterEnableRedirectData(RedirectData data, CmsEventArgs eventArgs)
        {
        }
        #endregion

        #region Settings
        /// <summary>
        /// Setting hooks receive the setting name, the new value typed only as object, and the site
        /// id. An override has to cast settingsValue itself and must handle any type the caller
        /// passes.
        /// </summary>
        public virtual void OnBeforeUpdateSetting(AliasSettingName settingsName, object settingsValue, long siteID, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateSetting(AliasSettingName settingsName, object settingsValue, long siteID, CmsEventArgs eventArgs)
        {
        }
        #endregion

        #region RegEx Alias

        public virtual void OnBeforeAddRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterAddRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnBeforeUpdateRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterUpdateRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// Regex alias deletion passes only the id, while add and update pass the full
        /// UrlAliasRegExData. An override that needs the entry's fields has to load them by id.
        /// </summary>
        public virtual void OnBeforeDeleteRegExAlias(long id, CmsEventArgs eventArgs)
        {
        }

        public virtual void OnAfterDeleteRegExAlias(long id, CmsEventArgs eventArgs)
        {
        }
        #endregion

        #region Deprecated Methods

        /// <summary>
        /// These obsolete hooks cover the manual, auto and community alias types. They can still be
        /// overridden, but doing so or calling them draws a compiler warning.
        /// </summary>
        [Obsolete]
        public virtual void OnBeforeAddManualAlias(Common.UrlAliasManualData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterAddManualAlias(Common.UrlAliasManualData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeUpdateManualAlias(Common.UrlAliasManualData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterUpdateManualAlias(Common.UrlAliasManualData data, CmsEventArgs eventArgs)
        {
        }

        /// <summary>
        /// As with regex aliases, the delete hooks in this obsolete group receive only an id.
        /// </summary>
        [Obsolete]
        public virtual void OnBeforeDeleteManualAlias(long id, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterDeleteManualAlias(long id, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeAddAutoAlias(Common.UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterAddAutoAlias(Common.UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeUpdateAutoAlias(Common.UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterUpdateAutoAlias(Common.UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeDeleteAutoAlias(long id, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterDeleteAutoAlias(long id, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeAddCommunityAlias(Common.UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterAddCommunityAlias(Common.UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeUpdateCommunityAlias(Common.UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterUpdateCommunityAlias(Common.UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnBeforeDeleteCommunityAlias(long id, CmsEventArgs eventArgs)
        {
        }

        [Obsolete]
        public virtual void OnAfterDeleteCommunityAlias(long id, CmsEventArgs eventArgs)
        {
        }
        #endregion
    }
}
