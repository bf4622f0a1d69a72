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
    /// Thin facade over IRedirectManager. Calls are forwarded without logging, so exceptions
    /// propagate.
    /// </summary>
    public class RedirectManager : CmsApi<RedirectManager>
    {
        /// <summary>
        /// Object instance for real work
        /// </summary>
        private IRedirectManager serviceInstance;

        #region Constructor and Factory methods

        /// <summary>
        /// Default Constructor
        /// </summary>
        public RedirectManager()
        {
        }

        public RedirectManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        private IRedirectManager GetInstance
        {
            get
            {
                if (serviceInstance == null)
                {
                    // Created on first use from the current RequestInformation and then reused for
                    // the lifetime of this manager.
                    serviceInstance = ObjectFactory.GetRedirectManager(this.RequestInformation);
                }

                return serviceInstance;
            }
        }

        #endregion

        #region Implementation of IRedirectManager

        /// <summary>
        /// Retrieves redirect information for the given url
        /// </summary>
        /// <param name="url">redirect url</param>
        /// <returns>target information if found else null</returns>
        public RedirectData GetTarget(Uri url)
        {
            // Per the summary, this returns null when no redirect matches the url, so callers must
            // handle null.
            return this.GetInstance.GetTarget(url);
        }
        
        /// <summary>
        /// Add Redirect
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public RedirectData Add(RedirectData data)
        {
            return this.GetInstance.Add(data);
        }

        /// <summary>
        /// Update
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public RedirectData Update(RedirectData data)
        {
            return this.GetInstance.Update(data);
        }

        /// <summary>
        /// Delete
        /// </summary>
        /// <param name="RedirectId"></param>
        public void Delete(long RedirectId)
        {
            this.GetInstance.Delete(RedirectId);
        }

        /// <summary>
        /// Delete All
        /// </summary>
        public void DeleteAll()
        {
            // Removes every redirect through the service in one call, with no filter.
            this.GetInstance.DeleteAll();
        }

        /// <summary>
        /// Get Item
        /// </summary>
        /// <param name="RedirectId"></param>
        /// <returns></returns>
        public RedirectData GetItem(long RedirectId)
        {
            return this.GetInstance.GetItem(RedirectId);
        }

        /// <summary>
        /// Get List
        /// </summary>
        /// <param name="criteria"></param>
        /// <returns></returns>
        public List<RedirectData> GetList(RedirectCriteria criteria)
        {
            return this.GetInstance.GetList(criteria);
        }

        #endregion
    }
}
