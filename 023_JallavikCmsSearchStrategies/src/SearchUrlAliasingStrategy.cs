using System;

using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Settings;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing;

namespace Jallavik.Cms.Search.Strategies
{
    /// <summary>
    /// Realizes all of the interface methods for this strategy, sending the data onto
    /// the crawler.  The crawler will then route those to the respective Search Engines.
    /// </summary>
    public class SearchUrlAliasingStrategy : UrlAliasingStrategy
    {
        /// <summary>
        /// Stays null until the Crawler property is first read, so building this strategy never
        /// calls ObjectFactory; the crawler is fetched on the first alias event instead.
        /// </summary>
        private ICrawler _crawler = null;
        /// <summary>
        /// Cnstructor
        /// </summary>
        public SearchUrlAliasingStrategy()
        { }

        /// <summary>
        /// Lazy instantiation of the ICrawler
        /// </summary>
        private ICrawler Crawler
        {
            get
            {
                // There is no lock, so two threads hitting the first event together may each call
                // ObjectFactory.GetCrawler and the later one overwrites the field; every caller
                // still gets a non-null crawler provided the factory returns one.
                if (_crawler == null)
                    _crawler = ObjectFactory.GetCrawler();

                // If the factory returns null, the field stays null, the next read asks the
                // factory again, and the calling handler throws a NullReferenceException.
                return _crawler;
            }
        }


        #region UrlAliasingStrategy Members

        /// <summary>
        /// Informs the crawler to perform the add alias action
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddAliasData(Cms.Settings.UrlAliasing.DataObjects.AliasData data, CmsEventArgs eventArgs)
        {
            // Every handler below forwards only the payload or id; eventArgs is never passed to
            // the crawler, so any state it carries does not reach the index.
            Crawler.AddAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Update alias action
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateAliasData(Cms.Settings.UrlAliasing.DataObjects.AliasData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Delete alias action
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteAliasData(Cms.Settings.UrlAliasing.DataObjects.AliasData data, CmsEventArgs eventArgs)
        {
            Crawler.DeleteAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Disable alias action
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDisableAliasData(Cms.Settings.UrlAliasing.DataObjects.AliasData data, CmsEventArgs eventArgs)
        {
            Crawler.DisableAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Enable Alias function
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterEnableAliasData(Cms.Settings.UrlAliasing.DataObjects.AliasData data, CmsEventArgs eventArgs)
        {
            Crawler.EnableAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Add Alias Rule
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddAliasRule(Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            Crawler.AddAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Update Alias 
        /// </summary> 
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateAliasRule(Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Update Alias 
        /// </summary>
        /// <param name="oldData"></param>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateAliasRule(AliasRuleData oldData, Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            // The previous rule in oldData is dropped, so the crawler sees the same call as the
            // single-argument overload and gets only the new rule.
            Crawler.UpdateAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Delete Alias 
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteAliasRule(Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            Crawler.DeleteAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Disable Alias 
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDisableAliasRule(Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            Crawler.DisableAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Enable Alias 
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterEnableAliasRule(Cms.Settings.UrlAliasing.DataObjects.AliasRuleData data, CmsEventArgs eventArgs)
        {
            Crawler.EnableAliasRule(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Add Auto Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddAutoAlias(UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
            Crawler.AddAutoAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Delete Auto Alias
        /// </summary>
        /// <param name="id"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteAutoAlias(long id, CmsEventArgs eventArgs)
        {
            // Deletes arrive as a bare id, not a data object, so the crawler must find the entry
            // to remove from the id alone.
            Crawler.DeleteAutoAlias(id);
        }

        /// <summary>
        /// Informs the crawler to perform the Update Auto Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateAutoAlias(UrlAliasAutoData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateAutoAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Add Manual Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddManualAlias(UrlAliasManualData data, CmsEventArgs eventArgs)
        {
            Crawler.AddManualAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the delete manual alias
        /// </summary>
        /// <param name="id"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteManualAlias(long id, CmsEventArgs eventArgs)
        {
            Crawler.DeleteManualAlias(id);
        }

        /// <summary>
        /// Informs the crawler to perform the Update Manual Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateManualAlias(UrlAliasManualData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateManualAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Add RegEx Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
            Crawler.AddRegExAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Delete RegEx alias - by ID
        /// </summary>
        /// <param name="id"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteRegExAlias(long id, CmsEventArgs eventArgs)
        {
            Crawler.DeleteRegExAlias(id);
        }

#if REGEX_ALIAS_BY_SITE_AND_EXPRESSION
        /// <summary>
        /// Informs the crawler to perform the Delete RegEx alias - by siteId and by Expression
        /// </summary>
        /// <param name="siteId"></param>
        /// <param name="expression"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteRegExAlias(long siteId, string expression, CmsEventArgs eventArgs)
        {
            // This overload names the regex alias by site and expression instead of by id; both
            // delete forms must be kept, because the base strategy may raise either one.
            Crawler.DeleteRegExAlias(siteId, expression);
        }
#endif

        /// <summary>
        /// Informs the crawler to perform the Update RegEx Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateRegExAlias(UrlAliasRegExData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateRegExAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Add Community Alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterAddCommunityAlias(UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
            Crawler.AddCommunityAlias(data);
        }

        /// <summary>
        /// Informs the crawler to perform the Delete Community Alias
        /// </summary>
        /// <param name="id"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterDeleteCommunityAlias(long id, CmsEventArgs eventArgs)
        {
            Crawler.DeleteCommunityAlias(id);
        }

        /// <summary>
        /// Informs the crawler to perform the update community alias
        /// </summary>
        /// <param name="data"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateCommunityAlias(UrlAliasCommunityData data, CmsEventArgs eventArgs)
        {
            Crawler.UpdateCommunityAlias(data);
        }

        /// <summary>
        /// Passes the alias setting change onto the crawler
        /// </summary>
        /// <param name="settingsName"></param>
        /// <param name="settingsValue"></param>
        /// <param name="siteID"></param>
        /// <param name="eventArgs"></param>
        public override void OnAfterUpdateSetting(AliasSettingName settingsName, object settingsValue, long siteID, CmsEventArgs eventArgs)
        {
            // The setting name is sent as its enum name text through ToString, so renaming an
            // AliasSettingName member changes the key the crawler receives, and settingsValue goes
            // on untyped. siteID is not forwarded, so the crawler cannot tell which site changed.
            Crawler.UpdateAliasSetting(settingsName.ToString(), settingsValue);
        }

        #endregion
    }
}
