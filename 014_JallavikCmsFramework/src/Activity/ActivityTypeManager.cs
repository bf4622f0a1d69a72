using System;
using System.Collections.Generic;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Wraps the activity type service; failures are written through Log.WriteError instead of
    /// EkException, then rethrown.
    /// </summary>
    public class ActivityTypeManager : CmsApi<ActivityTypeManager>
    {
        private Jallavik.Cms.Activity.IActivityType _ActivityTypeService;

        public ActivityTypeManager() { }

        public ActivityTypeManager(ApiAccessMode mode)
            : base(mode)
        { }

        #region Activity Type Service

        /// <summary>
        /// Gets an instance of the Activity Type Service.
        /// </summary>
        protected Jallavik.Cms.Activity.IActivityType ActivityTypeService
        {
            get
            {
                if (_ActivityTypeService == null)
                {
                    // Created lazily from this instance's request information and then reused.
                    _ActivityTypeService = ObjectFactory.GetActivityType(this.RequestInformation);
                }
                return _ActivityTypeService;
            }
        }

        #endregion

        #region Public API

        /// <summary>
        /// Add adds the specified Activity Type Data to the data store.
        /// </summary>
        /// <param name="ActivityTypeData">Activity Type Data to be added.</param>
        public Jallavik.Cms.Activity.ActivityTypeData Add(Jallavik.Cms.Activity.ActivityTypeData ActivityTypeData)
        {
            try
            {
                // Returns the stored activity type as the service gives it back.
                return ActivityTypeService.Add(ActivityTypeData);
            }
            catch (Exception e)
            {
                Log.WriteError(e);
                // A bare throw keeps the original stack trace after logging.
                throw;
            }
        }

        /// <summary>
        /// Update updates the specified Activity Type Data in the Activity Types
        /// repository.
        /// </summary>
        /// <param name="ActivityTypeData">Activity Type Data to be updated.</param>
        public Jallavik.Cms.Activity.ActivityTypeData Update(Jallavik.Cms.Activity.ActivityTypeData ActivityTypeData)
        {
            try
            {
                return ActivityTypeService.Update(ActivityTypeData);
            }
            catch (Exception e)
            {
                Log.WriteError(e);
                throw;
            }
        }

        /// <summary>
        /// Delete deletes the data with the specified ID.
        /// </summary>
        /// <param name="id">ID of the data to be deleted.</param>
        public void Delete(long id)
        {
            try
            {
                ActivityTypeService.Delete(id);
            }
            catch (Exception e)
            {
                Log.WriteError(e);
                throw;
            }
        }

        /// <summary>
        /// GetItem gets the Activity Type data with the specified ID.
        /// </summary>
        /// <param name="id">ID of the data to be retrieved.</param>
        /// <returns>The Activity Type Data object.</returns>
        public Jallavik.Cms.Activity.ActivityTypeData GetItem(long id)
        {
            try
            {
                return ActivityTypeService.GetItem(id);
            }
            catch (Exception e)
            {
                Log.WriteError(e);
                throw;
            }
        }

        /// <summary>
        /// Gets the data for all the Activity Types or Activity Types matching the specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to filter Activity Types in the query.</param>
        /// <returns>List of Activity Types found.</returns>
        public List<Jallavik.Cms.Activity.ActivityTypeData> GetList(ActivityTypeCriteria criteria)
        {
            try
            {
                // The criteria pass through unchanged; the service decides what an empty criteria
                // returns.
                return ActivityTypeService.GetList(criteria);
            }
            catch (Exception e)
            {
                Log.WriteError(e);
                throw;
            }
        }

        #endregion
    }
}
