/*
 * Manages per-user notification preferences through NotificationPreferenceDal, along with the
 * default preferences the DAL reads and deletes through separate calls. Add, Update and Delete
 * each handle a single record, log entry and exit, and wrap failures; Update and Delete then
 * notify the configured strategies. SaveUserPreferences takes one user's edited list, compares it
 * in CompareUserPreferenceLists with the stored user and default preferences to correct each
 * item's DataState, and then adds or deletes only the items left marked New or Delete. The DAL and
 * the strategy list are created on first use and cached on the instance.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using Microsoft.Practices.EnterpriseLibrary.Validation;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;
using Jallavik.Cms.Notifications.Provider;
using Jallavik.Cms.Framework;
using Jallavik.Cms.Notifications.DataIO;
using Jallavik.Cms.Interfaces.Context;
using Jallavik.Cms.Extensibility;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// Methods to manage NotificationPreferenceSetting
    /// </summary>
    public class NotificationPreference : INotificationPreference, ICmsObject
	{
		#region constructors
        /// <summary>
        /// Takes the request information from the current request provider; the other constructor
        /// lets a caller pass it in.
        /// </summary>
        public NotificationPreference()
        {
            _requestInformation = ObjectFactory.GetRequestInfoProvider().GetRequestInformation();
        }
        public NotificationPreference(EkRequestInformation requestInformation)
        {
            _requestInformation = requestInformation;
        }
		#endregion

		#region Data Members

        private EkRequestInformation _requestInformation;
        private Jallavik.Cms.Notifications.DataIO.NotificationPreferenceDal _preferenceDalInstance;
        private List<Cms.Extensibility.NotificationPreferenceStrategy> _notificationPreferenceStrategyList;

		#endregion

        #region Properties

        /// <summary>
        /// Throws until request information is available, then creates the DAL once and reuses it.
        /// A later change to RequestInformation does not reach a DAL that was already built.
        /// </summary>
        protected Jallavik.Cms.Notifications.DataIO.NotificationPreferenceDal PreferenceDalInstance
        {
            get
            {
                if (_requestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before methods can be fully used.");
                }

                if (_preferenceDalInstance == null)
                {
                    _preferenceDalInstance = new NotificationPreferenceDal(_requestInformation);
                }
                return _preferenceDalInstance;
            }
            set
            {
                _preferenceDalInstance = value;
            }
        }
        public EkRequestInformation RequestInformation
        {
            get
            {
                return _requestInformation;
            }
            set
            {
                _requestInformation = value;
            }
        }

        #endregion 

		#region Public Methods

        /// <summary>
        /// Save a NotificationPreferenceSetting
        /// </summary>
        /// <param name="preferenceData">NotificationPreferenceData type with data for save</param>
        public NotificationPreferenceData Add(NotificationPreferenceData preferenceData)
        {
            // The start and end log entries are paired through the finally block, so the end entry
            // is written even when validation or the save fails.
            Log.WriteStartMethod();
            try
            {
                ValidationResults results = preferenceData.Validate();
                if (!results.IsValid)
                {
                    throw (new CmsException(EkFunctions.GetAllValidationMessages(results)));
                }

                PreferenceDalInstance.Save(preferenceData);
            }
            catch (Exception ex)
            {
                // The validation CmsException is thrown inside the try, so callers receive it as
                // the inner exception of this outer CmsException, just like any DAL failure.
                throw new CmsException("Error while saving preferencedata", ex);
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return preferenceData;
        }

        /// <summary>
        /// Update a NotificationPreferenceSetting
        /// </summary>
        /// <param name="preferenceData">NotificationPreferenceData type with data for updating</param>
        public NotificationPreferenceData Update(NotificationPreferenceData preferenceData)
        {
            Log.WriteStartMethod();
            try
            {
                ValidationResults results = preferenceData.Validate();
                if (!results.IsValid)
                {
                    throw (new CmsException(EkFunctions.GetAllValidationMessages(results)));
                }
                PreferenceDalInstance.Save(preferenceData);
                // The strategy callback sits inside the try, so an exception from a strategy is
                // also wrapped in the CmsException, even though the save has already happened.
                OnAfterUpdateNotificationPreference(preferenceData);
            }
            catch (Exception ex)
            {
                throw new CmsException("Error while saving preferencedata", ex);
            }
            finally
            {
                Log.WriteEndMethod();
            }
            return preferenceData;
        }

        /// <summary>
        /// Delete NotificationPreferenceSetting. 
        /// </summary>
        /// <param name="id">Specifies NotificationPreferenceSetting to delete.</param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // Strategies are notified only after the DAL delete returns.
                PreferenceDalInstance.Delete(id);
                OnAfterDeleteNotificationPreference(id);
            }
            catch (Exception)
            {
                throw new Exception();
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Removes a default preference row directly, with no logging and no strategy callback.
        /// SaveUserPreferences calls it for items whose UserId or ActionSourceId is -1.
        /// </summary>
        public void DeleteDefaultPreference(long id)
        {
            PreferenceDalInstance.DeleteDefaultPreference(id);
        }

        /// <summary>
        /// Returns a NotificationPreference.
        /// </summary>
        /// <param name="id">The item to return.</param>
        public NotificationPreferenceData GetItem(long id)
        {
            // A single Id filter; the first returned row is the result, or null when no row
            // matches.
            NotificationPreferenceCriteria criteria = new NotificationPreferenceCriteria();
            criteria.AddFilter(NotificationPreferenceProperty.Id, CriteriaFilterOperator.EqualTo, id);
            List<NotificationPreferenceData> preference = GetList(criteria);
            if (preference.Count > 0)
            {
                return preference[0];
            }
            return null;
        }

        /// <summary>
        /// Returns a list of NotificationPreferences.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationPreferences.</returns>
        public List<NotificationPreferenceData> GetList(Criteria<NotificationPreferenceProperty> criteria)
        {
            return PreferenceDalInstance.GetList(criteria);
        }

        /// <summary>
        /// Returns a list of NotificationPreferenceSetting.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationPreferenceSetting.</returns>
        List<NotificationPreferenceData> INotificationPreference.GetListRef(ref NotificationPreferenceCriteria criteria)
        {
            // The ref parameter is only read, so the caller's criteria reference stays as it was.
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a list of NotificationPreferences.
        /// </summary>
        /// <param name="criteria">The criteria to use for the query.</param>
        /// <returns>A list of NotificationPreferences.</returns>
        public List<NotificationPreferenceData> GetDefaultPreferenceList(Criteria<NotificationPreferenceProperty> criteria)
        {
            return PreferenceDalInstance.GetDefaultPreferenceList(criteria);
        }

        public List<UserNotificationData> GetUserNotificationListForActivity(Activity.ActivityData activity, PagingInfo paging)
        {
            // Unpacks the activity into the object id, activity type id, acting user id and scope
            // object id that the DAL query takes, and passes the paging on unchanged.
            return PreferenceDalInstance.GetUserListForNotification(activity.ObjectId, activity.ActivityTypeId, activity.ActionUser.Id, activity.ScopeObjectId, paging);
        }

        public void SaveUserPreferences(List<NotificationPreferenceData> preferenceList)
        {
            // An empty list returns before any database call.
            if (preferenceList.Count == 0)
            {
                return;
            }
            // The first item's UserId fixes the user. Any item for another user stops the whole
            // call before anything is saved.
            long userId = preferenceList[0].UserId;
            foreach (NotificationPreferenceData pref in preferenceList)
            {
                if (pref.UserId != userId)
                {
                    throw new CmsException("SaveUserPreferences can only be used for a single users preferences.  Different user IDs found in list.");
                }
            }

            NotificationPreferenceCriteria criteria = new NotificationPreferenceCriteria();
            // The lookup reads up to 1000 of the user's preferences in one page. The same criteria
            // object is then reused for the default preference query.
            criteria.PagingInfo.RecordsPerPage = 1000;
            criteria.AddFilter(NotificationPreferenceProperty.UserId, CriteriaFilterOperator.EqualTo, userId);
            List<NotificationPreferenceData> existingUserPreferences = GetList(criteria);
            List<NotificationPreferenceData> defaultPreferences = GetDefaultPreferenceList(criteria);
            // Default preferences are appended after the user's own rows. When
            // CompareUserPreferenceLists searches the combined list, a user row is therefore found
            // before a default row with the same key.
            existingUserPreferences.AddRange(defaultPreferences);
            // CompareUserPreferenceLists changes DataState and Id on the items of preferenceList
            // in place, and the loop below depends on those corrected values.
            CompareUserPreferenceLists(existingUserPreferences, preferenceList);

            foreach (NotificationPreferenceData pref in preferenceList)
            {
                // Only New and Delete items cause database work; Unchanged and Updated items are
                // skipped here. New items go through Add, which validates and saves but raises no
                // strategy callback.
                switch (pref.DataState)
                {
                    case EkEnumeration.DataState.New:
                        Add(pref);

                        break;
                    case EkEnumeration.DataState.Delete:

                        // A -1 in UserId or ActionSourceId sends the delete to
                        // DeleteDefaultPreference; otherwise Delete removes the user's row and
                        // notifies strategies. In both cases the Id was copied from the matching
                        // stored row during the comparison.
                        if (pref.UserId == -1 || pref.ActionSourceId == -1)
                        {
                            DeleteDefaultPreference(pref.Id);
                        }
                        else
                        {
                            Delete(pref.Id);
                        }
                        break;
                }
            }
        }

        /// <summary>
        /// Matches each new item to an existing one by ObjectId, ActivityTypeId, AgentId,
        /// ActionSourceId and UserId, and rewrites its DataState so that only real changes are
        /// saved. For example, an item marked Delete that matches stored row 42 gets Id 42 and
        /// stays Delete. The same item with no match becomes Unchanged, and an item marked New that
        /// already has a match also becomes Unchanged.
        /// </summary>
        private void CompareUserPreferenceLists(List<NotificationPreferenceData> existingPreferences, List<NotificationPreferenceData> newPreferences)
        {
            foreach (NotificationPreferenceData newPref in newPreferences)
            {
                // Find returns the first match in list order, or null when no stored row agrees on
                // all five fields.
                NotificationPreferenceData existingPref =
                    existingPreferences.Find(
                        delegate(NotificationPreferenceData match)
                        {
                            return match.ObjectId == newPref.ObjectId &&
                                    match.ActivityTypeId == newPref.ActivityTypeId &&
                                    match.AgentId == newPref.AgentId &&
                                    match.ActionSourceId == newPref.ActionSourceId &&
                                    match.UserId == newPref.UserId;
                        }
                     );
                switch (newPref.DataState)
                {
                    case EkEnumeration.DataState.Unchanged:
                        // Checkbox was unchecked to default because preference doesn't exist
                        if (existingPref == null)
                        {
                            newPref.DataState = EkEnumeration.DataState.New;
                        }
                        break;

                    case EkEnumeration.DataState.New:
                    // Updated is handled exactly like New: an existing match means there is
                    // nothing to write.
                    case EkEnumeration.DataState.Updated:
                        // Preference already exists so don't save it
                        if (existingPref != null)
                        {
                            newPref.DataState = EkEnumeration.DataState.Unchanged;
                        }
                        break;
                    case EkEnumeration.DataState.Delete:
                        if (existingPref == null)
                        {
                            // Checkbox was checked, but a per-user preference doesn't need to be added
                            newPref.DataState = EkEnumeration.DataState.Unchanged;
                        }
                        else
                        {
                            // Update the ID for delete so it can be found later :-)
                            newPref.Id = existingPref.Id;
                        }
                        break;
                }

            }
        }

		#endregion

		#region Strategy Methods
        /// <summary>
        /// Loaded once per instance under the key NotificationPreferenceSetting and reused by both
        /// callbacks.
        /// </summary>
        protected List<Cms.Extensibility.NotificationPreferenceStrategy> NotificationPreferenceStrategyList
        {
            get
            {
                if (this._notificationPreferenceStrategyList == null)
                {
                    this._notificationPreferenceStrategyList = ObjectFactory.GetStrategyList<Cms.Extensibility.NotificationPreferenceStrategy>("NotificationPreferenceSetting");
                }
                return this._notificationPreferenceStrategyList;
            }
        }

        protected void OnAfterDeleteNotificationPreference(long id)
        {
            foreach (Cms.Extensibility.NotificationPreferenceStrategy strategy in NotificationPreferenceStrategyList)
            {
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(id, RequestInformation);

                strategy.OnAfterDeleteNotificationPreference(id, e);
            }
        }

        protected void OnAfterUpdateNotificationPreference(NotificationPreferenceData todoList)
        {
            foreach (Cms.Extensibility.NotificationPreferenceStrategy strategy in NotificationPreferenceStrategyList)
            {
                // Each strategy gets fresh event args carrying the saved item's Id.
                Cms.Extensibility.CmsEventArgs e = new Cms.Extensibility.CmsEventArgs(todoList.Id, RequestInformation);

                strategy.OnAfterUpdateNotificationPreference(todoList, e);
            }
        }
		#endregion
		
	} 
}
