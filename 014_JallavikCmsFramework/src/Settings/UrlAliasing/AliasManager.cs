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
    /// Thin facade over IAliasManager. Every public member forwards to the service and adds no
    /// logging or checks of its own, so service exceptions reach the caller unchanged.
    /// </summary>
    public class AliasManager : CmsApi<AliasManager>
    {
        /// <summary>
        /// Object instance for real work
        /// </summary>
        private IAliasManager serviceInstance;

        #region Constructor and Factory methods

        /// <summary>
        /// Default Constructor
        /// </summary>
        public AliasManager()
        {
        }

        /// <summary>
        /// The access mode goes to the base class. The service is built later, on first use, from
        /// RequestInformation.
        /// </summary>
        public AliasManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        private IAliasManager GetInstance
        {
            get
            {
                // Lazy creation means the service is bound to whatever RequestInformation holds on
                // first access. Later changes to the request information do not reach an instance
                // that already exists. The null check has no lock, so two threads on one manager
                // may each build an instance.
                if (serviceInstance == null)
                {
                    serviceInstance = ObjectFactory.GetAliasManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }

        #endregion

        #region Implementation of IAliasManager

        /// <summary>
        /// Retrieves content/taxonomy/menu/smart form descriptor for the given alias url
        /// </summary>
        /// <param name="url">alias url</param>
        /// <param name="LanguageId"></param>
        /// <returns>target information if found else null</returns>
        public AliasData GetTarget(Uri url, long LanguageId )
        {
            // The language id is passed through untouched. Per the summary above, the result is
            // null when no alias matches, so callers must check for null.
            return this.GetInstance.GetTarget(url, LanguageId);
        }

        /// <summary>
        /// Add Alias
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public AliasData Add(AliasData data)
        {
            return this.GetInstance.Add(data);
        }

        /// <summary>
        /// Update
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public AliasData Update(AliasData data)
        {
            return this.GetInstance.Update(data);
        }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="AliasId"></param>
        public void Delete(long AliasId)
        {
            this.GetInstance.Delete(AliasId);
        }

        /// <summary>
        /// Delete All
        /// </summary>
        public void DeleteAll()
        {
            // This removes every alias through the service in one call, with no confirmation or
            // filter at this layer.
            this.GetInstance.DeleteAll();
        }

        /// <summary>
        /// Get Item
        /// </summary>
        /// <param name="AliasId"></param>
        /// <returns></returns>
        public AliasData GetItem(long AliasId)
        {
            return this.GetInstance.GetItem(AliasId);
        }

        /// <summary>
        /// Get List
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<AliasData> GetList(AliasCriteria criteria)
        {
            return this.GetInstance.GetList(criteria);
        }

        /// <summary>
        /// Get Alias
        /// </summary>
        /// <param name="TargetId"></param>
        /// <param name="LanguageId"></param>
        /// <param name="targetType"></param>
        /// <returns></returns>
        public AliasData GetAlias(long TargetId, int LanguageId, EkEnumeration.TargetType targetType)
        {
            // LanguageId is an int here but a long in GetTarget. Values are forwarded as given.
            return this.GetInstance.GetAlias(TargetId, LanguageId, targetType);
        }

        /// <summary>
        /// CheckForDuplicateJallavikAlias
        /// </summary>
        /// <param name="AliasName"></param>
        /// <returns></returns>
        public bool IsValidJallavikAlias(string AliasName)
        {
            // The name says "valid" while the summary says duplicate check. The bool comes
            // straight from the service.
            return GetInstance.IsValidJallavikAlias(AliasName);
        }

        #endregion
    }
}
