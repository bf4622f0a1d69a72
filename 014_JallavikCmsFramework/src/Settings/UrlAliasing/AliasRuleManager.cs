using System;
using System.Collections.Generic;
using Jallavik.Cms.Settings.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.DataObjects;
using Jallavik.Cms.Common;
using static Jallavik.Cms.ObjectFactory;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.UrlAliasing
{
    /// <summary>
    /// Thin facade over IAliasRuleManager. Calls are forwarded with no logging, so exceptions
    /// propagate unchanged.
    /// </summary>
    public class AliasRuleManager : CmsApi<AliasRuleManager>
    {
        /// <summary>
        /// Object instance for real work
        /// </summary>
        private IAliasRuleManager serviceInstance;

        #region Constructor and Factory methods

        /// <summary>
        /// Default Constructor
        /// </summary>
        public AliasRuleManager()
        {

        }

        public AliasRuleManager(ApiAccessMode mode)
            : base(mode)
        {

        }

        #endregion

        #region Properties

        private IAliasRuleManager GetInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    // The instance is created once per manager, on first use, from the current
                    // RequestInformation. Later changes are not seen.
                    serviceInstance = ObjectFactory.GetAliasRuleManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }
        #endregion

        #region Implementation of IAliasRuleManager
        /// <summary>
        /// Add a new rule
        /// </summary>
        /// <param name="data">Instance for AliasRuleData class</param>
        /// <returns>AliasRuleData instance for newly added data</returns>
        public AliasRuleData Add(AliasRuleData data)
        {
            return this.GetInstance.Add(data);
        }

        /// <summary>
        /// Update Alias Rule
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public AliasRuleData Update(AliasRuleData data)
        {
            return this.GetInstance.Update(data);
        }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="ConfigId"></param>
        public void Delete(long ConfigId)
        {
            this.GetInstance.Delete(ConfigId);
        }

        /// <summary>
        /// Delete Aliases
        /// </summary>
        /// <param name="ConfigId"></param>
        public void DeleteAliases(long ConfigId)
        {
            // DeleteAliases, DisableAliases and EnableAliases act on the aliases produced by the
            // rule with this ConfigId. Delete removes the rule itself.
            this.GetInstance.DeleteAliases(ConfigId);
        }

        /// <summary>
        /// Disable Aliases
        /// </summary>
        /// <param name="ConfigId"></param>
        public void DisableAliases(long ConfigId)
        {
            this.GetInstance.DisableAliases(ConfigId);
        }

        /// <summary>
        /// Enable Aliases
        /// </summary>
        /// <param name="ConfigId"></param>
        public void EnableAliases(long ConfigId)
        {
            this.GetInstance.EnableAliases(ConfigId);
        }

        /// <summary>
        /// Get Item
        /// </summary>
        /// <param name="ConfigId"></param>
        /// <returns></returns>
        public AliasRuleData GetItem(long ConfigId)
        {
            return this.GetInstance.GetItem(ConfigId);
        }

        /// <summary>
        /// Get List
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<AliasRuleData> GetList(AliasRuleCriteria criteria)
        {
            return this.GetInstance.GetList(criteria);
        }

        /// <summary>
        /// Get List
        /// </summary>
        /// <param name="SourceId"></param>
        /// <param name="type"></param>
        /// <param name="siteId"></param>
        /// <param name="languageId"></param>
        /// <returns></returns>
        public List<AliasRuleData> GetList(long SourceId, EkEnumeration.AliasRuleType type, long siteId, int languageId)
        {
            // This overload filters by source, rule type, site and language. The criteria overload
            // above is the general form.
            return this.GetInstance.GetList(SourceId, type, siteId, languageId);
        }

        /// <summary>
        /// Disable all aliases and rules
        /// </summary>
        public void DisableAll()
        {
            // Per its summary, this disables all aliases and all rules in one call.
            this.GetInstance.DisableAll();
        }

        #endregion
    }
}
