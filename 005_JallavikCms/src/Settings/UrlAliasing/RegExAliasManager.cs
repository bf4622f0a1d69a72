using System;
using System.Collections.Generic;

using Jallavik.Cms;
using Jallavik.Cms.Common;
using Jallavik.Cms.UrlAliasing;
using Jallavik.Cms.Settings.UrlAliasing.Dal;

#region Jallavik.Cms.Settings.UrlAliasing

namespace Jallavik.Cms.Settings.UrlAliasing
{
    /// <summary>
    /// Integrates url aliasing regular expression and its functionality with the CMS.
    /// </summary>
    public class RegExAliasManager : CmsBusinessObject, Jallavik.Cms.UrlAliasing.IRegExAliasManager
    {
        /// <summary>
        /// Initializes a new instance of the RegExAliasManager class.
        /// </summary>
        private RegExAliasManager()
        {
        }

        /// <summary>
        /// Initializes a new instance of the RegExAliasManager class using specified EkRequestInformation object.
        /// </summary>
        /// <param name="requestInformation"></param>
        public RegExAliasManager(EkRequestInformation requestInformation) : base(requestInformation)
        {
        }

        /// <summary>
        /// Gets the regular expression alias BI.
        /// </summary>
        /// <value>The URL alias reg ex BI.</value>
        protected UrlAliasRegExBI UrlAliasRegExBI
        {
            get
            {
                // Created on first use and reused for the life of this manager, so every call
                // shares one BI bound to the same request information.
                if (this._urlAliasRegExBI == null)
                {
                    this._urlAliasRegExBI = new UrlAliasRegExBI(this.RequestInformation);
                }
                return this._urlAliasRegExBI;
            }
        }

        private UrlAliasRegExBI _urlAliasRegExBI;

        /// <summary>
        /// Gets the regular expression alias data access layer object.
        /// </summary>
        private RegExAliasDal RegExAliasDal
        {
            get
            {
                // Built lazily so a manager used only for BI calls never constructs a data access
                // object.
                if (_regExAliasDal == null)
                {
                    _regExAliasDal = new RegExAliasDal(this.RequestInformation);
                }
                return _regExAliasDal;
            }
        }

        RegExAliasDal _regExAliasDal;

        /// <summary>
        /// Adds regular expression data.
        /// </summary>
        /// <param name="data">Object used to transfer data to the API.</param>
        public UrlAliasRegExData Add(UrlAliasRegExData data)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Permission and enabled checks live in the BI, so this manager adds none of its
                // own before the call.
                return this.UrlAliasRegExBI.Add(data, this.RequestInformation.UserId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates specified data in regular expression table.
        /// </summary>
        /// <param name="data">The data.</param>
        /// <returns></returns>
        public UrlAliasRegExData Update(UrlAliasRegExData data)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // The BI returns a placeholder object without saving when aliasing is disabled,
                // yet the update strategies below still run with the caller's data.
                UrlAliasRegExData aliasRegExData = this.UrlAliasRegExBI.Update(data, this.RequestInformation.UserId);
                // Strategies receive the caller's data, not the object returned by the BI, so they
                // see the values as submitted.
                this.OnAfterUpdateRegExAlias(data);

                return aliasRegExData;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes a url alias regular expression item
        /// </summary>
        /// <param name="regExId">Value for the id of the regular expression to delete</param>
        public void Delete(long regExId)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // When aliasing is disabled the BI returns without deleting, but the delete
                // strategies still fire for this id.
                this.UrlAliasRegExBI.Delete(regExId, this.RequestInformation.UserId);
                this.OnAfterDeleteRegExAlias(regExId);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the specified regular expression alias.
        /// </summary>
        /// <param name="id"></param>
        /// <returns></returns>
        public UrlAliasRegExData GetItem(long id)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Filters on the primary id, so at most one row is expected; only the first row is
                // used.
                RegExAliasCriteria criteria = new RegExAliasCriteria();
                criteria.AddFilter(RegExAliasProperty.Id, CriteriaFilterOperator.EqualTo, id);
                // Reads straight from the data access layer, so unlike the BI this lookup ignores
                // whether aliasing is enabled.
                List<UrlAliasRegExData> regExSampleList = RegExAliasDal.GetList(criteria);
                if (regExSampleList.Count > 0)
                {
                    return regExSampleList[0];
                }

                // An unknown id yields null rather than an exception.
                return null;
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Retrieves all regular expressions.
        /// </summary>
        /// <returns></returns>
        public List<UrlAliasRegExData> GetList(RegExAliasCriteria criteria)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                return RegExAliasDal.GetList(criteria);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Explicit interface member; the ref argument is passed on by value and never reassigned.
        /// </summary>
        List<UrlAliasRegExData> Jallavik.Cms.UrlAliasing.IRegExAliasManager.GetListRef(ref RegExAliasCriteria criteria)
        {
            return this.GetList(criteria);
        }

        /// <summary>
        /// Retrieves the target for a given source URL alias.
        /// </summary>
        /// <param name="urlAlias">The identified URL source alias.</param>
        /// <param name="host">The identified URL hostname.</param>
        /// <returns>The identified URL target</returns>
        public string GetTarget(string urlAlias, string host)
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // Returns an empty string when aliasing is disabled.
                return this.UrlAliasRegExBI.GetTarget(urlAlias, host);
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Clears cache items linked to regular expressions.
        /// </summary>
        public void ClearCache()
        {
            Jallavik.Cms.Instrumentation.Log.WriteStartMethod();
            try
            {
                // The BI method has an empty body, so this call only writes the log entries.
                this.UrlAliasRegExBI.ClearCache();
            }
            finally
            {
                Jallavik.Cms.Instrumentation.Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets list of strategies to run for Url Aliasing events.
        /// </summary>
        protected List<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy> UrlAliasingStrategyList
        {
            get
            {
                // Loaded once per manager from the factory under the "UrlAliasing" key, so
                // strategies registered later are not seen by this instance.
                if (_urlAliasingStrategyList == null)
                {
                    _urlAliasingStrategyList = ObjectFactory.GetStrategyList<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy>("UrlAliasing");
                }

                return _urlAliasingStrategyList;
            }
        }

        List<ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy> _urlAliasingStrategyList;

        /// <summary>
        /// Triggers the OnAfter... Strategies.
        /// </summary>
        /// <param name="id">Id of regular expression alias that was deleted.</param>
        protected void OnAfterDeleteRegExAlias(long id)
        {
            foreach (Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy strategy in UrlAliasingStrategyList)
            {
                // A fresh event args object is built for each strategy, so one strategy's changes
                // to its args do not reach the next.
                var args = new Extensibility.CmsEventArgs(id, this.RequestInformation);

                strategy.OnAfterDeleteRegExAlias(id, args);
            }
        }

        /// <summary>
        /// Triggers the OnAfter... Strategies.
        /// </summary>
        /// <param name="data">The Url Alias Reg Ex Data.</param>
        protected void OnAfterUpdateRegExAlias(UrlAliasRegExData data)
        {
            foreach (Jallavik.Cms.ObjectStrategies.Interfaces.UrlAliasing.UrlAliasingStrategy strategy in UrlAliasingStrategyList)
            {
                // The args carry data.Id; data must not be null or this throws before any strategy
                // runs.
                var args = new Extensibility.CmsEventArgs(data.Id, this.RequestInformation);

                strategy.OnAfterUpdateRegExAlias(data, args);
            }
        }
    }
}
#endregion
