/*
 * Manages notification agent records on top of NotificationAgentDal and links them to the agent
 * providers loaded by NotificationAgentManager. Add, Update and Delete first validate or guard
 * their input and then call the DAL; Update and Delete then notify each configured extensibility
 * strategy. GetItem and GetAgent build on GetList, and GetAgent maps a stored record to its
 * provider by the record's Name. The DAL and the strategy list are created on first use and cached
 * on the instance, so request information has to be available before any data method runs.
 */
using System;
using System.Data.SqlClient;
using System.Collections.Generic;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Content;
using Jallavik.Cms.Search;
using Jallavik.Cms.Search.Expressions;
using Jallavik.Cms.Community;
using Jallavik.Cms.Framework;
using Jallavik.Cms.User;
using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Notifications.DataIO;
using Jallavik.Cms.Interfaces.Context;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Methods to manage NotificationAgentSetting
    /// </summary>
    public class NotificationAgentSetting : INotificationAgentSetting, ICmsObject
	{
		#region constructors
        /// <summary>
        /// Takes the request information from the current request provider; the other constructor
        /// lets a caller supply it directly.
        /// </summary>
        public NotificationAgentSetting()
        {
            _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }
        public NotificationAgentSetting(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
		#endregion

		#region Data Members

        private EkRequestInformation _requestInformation;
        private Jallavik.Cms.Notifications.DataIO.NotificationAgentDal _dalInstance;
        private List<Cms.Extensibility.NotificationAgentSettingStrategy> _notificationAgentSettingStrategyList;

		#endregion

        #region Properties
        /// <summary>
        /// Throws while no request information is set; otherwise builds the DAL once and reuses it.
        /// Changing RequestInformation later does not rebuild a DAL already cached, and the setter
        /// lets another DAL instance be supplied.
        /// </summary>
        protected Jallavik.Cms.Notifications.DataIO.NotificationAgentDal DalInstance
        {
            get
            {
                if (_requestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before methods can be fully used.");
                }

                if (_dalInstance == null)
                {
                    _dalInstance = new NotificationAgentDal(_requestInformation);
                }

                return _dalInstance;
            }
            set
            {
                _dalInstance = value;
            }
        }

        public EkRequestInformation RequestInformation
        {
            get { return _requestInformation; }
            set { _requestInformation = value; }
        }
        #endregion

		#region Public Methods

        /// <summary>
        /// Save a NotificationAgentSetting
        /// </summary>
        /// <param name="agentData">NotificationAgentData type with data for save</param>
        public NotificationAgentData Add(NotificationAgentData agentData)
        {
            // Validation runs before any database call, and all of its messages are joined into
            // one CmsException, so nothing is saved for invalid data.
            ValidationResults results = agentData.Validate();
            if (!results.IsValid)
            {
                throw new CmsException(EkFunctions.GetAllValidationMessages(results));
            }
            try
            {
                // Save writes the new id back onto agentData, so the same object is returned
                // carrying its stored id. Add raises no strategy callback, unlike Update.
                DalInstance.Save(agentData);
                return agentData;
            }
            catch (SqlException ex)
            {
                // Only this error number is turned into a readable message; every other
                // SqlException keeps its original type and stack through the bare throw.
                if (ex.Number == 2627)
                {
                    // Unique constraint violation
                    throw new Exception("Duplicate agent name.");
                }
                else 
                {
                    throw;
                }
            }
        }

        /// <summary>
        /// Update a NotificationAgentSetting
        /// </summary>
        /// <param name="agentData">NotificationAgentData type with data for updating</param>
        public NotificationAgentData Update(NotificationAgentData agentData)
        {
            ValidationResults results = agentData.Validate();
            if (!results.IsValid)
            {
                throw new CmsException(EkFunctions.GetAllValidationMessages(results));
            }

            // Update goes through the same DAL Save call as Add. Strategies are told only after
            // the save returns.
            DalInstance.Save(agentData);
            OnAfterUpdate(agentData);
            return agentData;
        }

        /// <summary>
        /// Delete NotificationAgentSetting. 
        /// </summary>
        /// <param name="id">Specifies NotificationAgentSetting to delete.</param>
        public void Delete(long id)
        {
            // Ids 1 and 2 are always refused, and the check runs before the database is touched.
            if (id == 1 || id == 2)
            {
                throw new CmsException("Cannot delete System Notification Agents.");
            }

            DalInstance.Delete(id);
            // Strategies hear of the delete only if the DAL call did not throw.
            OnAfterDelete(id);
        }

        /// <summary>
        /// Returns a NotificationAgentSetting.
        /// </summary>
        /// <param name="id">The item to return.</param>
        public NotificationAgentData GetItem(long id)
        {
            // A single AgentId filter; the first returned row is the result, or null when no row
            // matches.
            NotificationAgentCriteria criteria = new NotificationAgentCriteria();
            criteria.AddFilter(NotificationAgentProperty.AgentId, CriteriaFilterOperator.EqualTo, id);
            List<NotificationAgentData> notificationAgentSetting = GetList(criteria);
            if (notificationAgentSetting.Count > 0)
            {
                return notificationAgentSetting[0];
            }
            return null;
        }

        /// <summary>
        /// Returns a list of NotificationAgentSettings.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationAgentSettings.</returns>
        public List<NotificationAgentData> GetList(Criteria<NotificationAgentProperty> criteria)
        {
            return DalInstance.GetList(criteria);
        }

        /// <summary>
        /// Returns a list of NotificationAgentSettings.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationAgentSettings.</returns>
        List<NotificationAgentData> INotificationAgentSetting.GetListRef(ref Criteria<NotificationAgentProperty> criteria)
        {
            // The ref parameter is only read, so the caller's criteria reference is never
            // replaced. Paging totals set by the DAL still reach the caller through the shared
            // criteria object.
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a list of NotificationAgentProvider.
        /// </summary>
        /// <returns>A list of NotificationAgentProvider.</returns>
        public List<NotificationAgent> GetRegisteredAgentList()
        {
            // Copies the providers into a new list, so callers can change that list without
            // touching the read-only provider collection.
            List<NotificationAgent> providerList = new List<NotificationAgent>();
            foreach (NotificationAgent agent in NotificationAgentManager.Providers)
            {
                providerList.Add(agent);
            }
            return providerList;
        }

        public NotificationAgent GetAgent(long id)
        {
            NotificationAgentData data = GetItem(id);
            // The stored record's Name is the key into the configured providers. A name with no
            // configured provider yields null, which UserNotificationSetting checks for before
            // using the agent.
            return NotificationAgentManager.Providers[data.Name];
        }

		#endregion

		#region Strategy Methods

        /// <summary>
        /// Loaded once per instance under the key NotificationAgentSetting and reused for every
        /// later callback.
        /// </summary>
        protected List<Cms.Extensibility.NotificationAgentSettingStrategy> NotificationAgentSettingStrategyList
        {
            get
            {
                if (this._notificationAgentSettingStrategyList == null)
                {
                    this._notificationAgentSettingStrategyList = ObjectFactory.GetStrategyList<Cms.Extensibility.NotificationAgentSettingStrategy>("NotificationAgentSetting");
                }
                return this._notificationAgentSettingStrategyList;
            }
        }

        protected void OnAfterDelete(long id)
        {
            foreach (Cms.Extensibility.NotificationAgentSettingStrategy strategy in NotificationAgentSettingStrategyList)
            {
                // Each strategy receives its own event args, built from the id and the current
                // request information.
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(id, RequestInformation);

                strategy.OnAfterDelete(id, e);
            }
        }

        protected void OnAfterUpdate(NotificationAgentData todoList)
        {
            foreach (Cms.Extensibility.NotificationAgentSettingStrategy strategy in NotificationAgentSettingStrategyList)
            {
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(todoList.Id, RequestInformation);

                strategy.OnAfterUpdate(todoList, e);
            }
        }

		#endregion
		
	} 
}
