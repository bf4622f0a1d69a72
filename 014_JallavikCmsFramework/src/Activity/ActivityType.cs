using System;
using System.Collections.Generic;
using System.ComponentModel;

using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Framework.Activity
{
    /// <summary>
    /// Hidden from IntelliSense and marked obsolete in favour of ActivityTypeManager; Add and
    /// Update drop the returned data.
    /// </summary>
    [EditorBrowsable(EditorBrowsableState.Never)]
    [Obsolete("Use Jallavik.Cms.Framework.Activity.ActivityTypeManager")]
    public class ActivityType : CmsApi<ActivityType>
    {
        private Jallavik.Cms.Activity.IActivityType _ActivityTypeService;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityType"/> class.
        /// </summary>
        public ActivityType() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityType"/> class.
        /// </summary>
        /// <param name="mode">The mode.</param>
        public ActivityType(ApiAccessMode mode) : base(mode)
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
                    // Created lazily from this instance's request information and held afterwards.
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
        public void Add(Jallavik.Cms.Activity.ActivityTypeData ActivityTypeData)
        {
            try
            {
                // The added activity type returned by the service is dropped, so its generated ID
                // is not available here.
                ActivityTypeService.Add(ActivityTypeData);
            }
            catch (Exception exp)
            {
                // Errors are written through Log.WriteError and rethrown with the original stack.
                Log.WriteError(exp);
                throw;
            }
        }

        /// <summary>
        /// Update updates the specified Activity Type Data in the Activity Types
        /// repository.
        /// </summary>
        /// <param name="ActivityTypeData">Activity Type Data to be updated.</param>
        public void Update(Jallavik.Cms.Activity.ActivityTypeData ActivityTypeData)
        {
            try
            {
                ActivityTypeService.Update(ActivityTypeData);
            }
            catch (Exception exp)
            {
                Log.WriteError(exp);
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
            catch (Exception exp)
            {
                Log.WriteError(exp);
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
            catch (Exception exp)
            {
                Log.WriteError(exp);
                throw;
            }
        }

        /// <summary>
        /// Gets the data for all the Activity Types or Activity Types matching the specified criteria.
        /// </summary>
        /// <param name="criteria">The criteria used to filter Activity Types in the query.</param>
        /// <returns>List of Activity Types found.</returns>
        public List<Jallavik.Cms.Activity.ActivityTypeData> GetList(Jallavik.Cms.Common.Criteria<Jallavik.Cms.Activity.ActivityTypeProperty> criteria)
        {
            try
            {
                // Takes the plain criteria type rather than ActivityTypeCriteria.
                return ActivityTypeService.GetList(criteria);
            }
            catch (Exception exp)
            {
                Log.WriteError(exp);
                throw;
            }
        }

        #endregion
    }
}
