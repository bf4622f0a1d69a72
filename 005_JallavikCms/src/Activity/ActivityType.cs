namespace Jallavik.Cms.Activity
{
    using System;
    using System.Collections.Generic;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;
    using Jallavik.Cms.Activity.DataIO;

    /// <summary>
    /// Class holding an ActivityType, which acts as another ObjectType.
    /// Provides CRUD for ActivityType table.
    /// </summary>
    public class ActivityType : CmsBusinessObject, IActivityType
    {
        #region declarations

        /// <summary>
        /// DataAccessLayer instance: wrapper for ADO.Net classes.
        /// </summary>
        private ActivityTypeDal _ActivityTypeDalInstance;

        #endregion

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityType" /> class.
        /// Constructor
        /// Default constructor
        /// </summary>
        public ActivityType()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityType" /> class.
        /// Constructor
        /// </summary>
        /// <param name="requestInformation">
        /// Request information object.
        /// </param>
        public ActivityType(EkRequestInformation requestInformation)
            : base(requestInformation)
        {
        }

        #endregion

        #region internal methods

        /// <summary>
        /// Gets the DAL.
        /// </summary>
        /// <value>The ActivityType DAL object.</value>
        internal ActivityTypeDal ActivityTypeDal
        {
            get
            {
                // Unlike ActivityStream, this check runs on every access, so it fails even after a
                // DAL was once built if RequestInformation is later cleared.
                if (this.RequestInformation == null)
                {
                    throw new InvalidOperationException("RequestInformation must be set before the object can be used.");
                }

                if (this._ActivityTypeDalInstance == null)
                {
                    // Built once and reused for the life of this object.
                    this._ActivityTypeDalInstance = new ActivityTypeDal(this.RequestInformation);
                }

                return this._ActivityTypeDalInstance;
            }
        }

        #endregion

        #region public methods

        /// <summary>
        /// Adds an ActivityType to the database (DML)
        /// </summary>
        /// <param name="activityTypeData">
        /// ActivityType Data.  
        /// </param>
        /// <returns>ActivityType Data.</returns>
        public ActivityTypeData Add(ActivityTypeData activityTypeData)
        {
            Log.WriteStartMethod();
            try
            {
                // Validation runs before the DAL call, so an invalid object never reaches the
                // database.
                this.ValidateDataObject(activityTypeData);

                this.ActivityTypeDal.Add(activityTypeData);

                // The same instance is returned, with whatever changes the DAL made to it.
                return activityTypeData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Updates an ActivityType
        /// </summary>
        /// <param name="activityTypeData">
        /// ActivityType data.
        /// </param>
        /// <returns>ActivityType Data.</returns>
        public ActivityTypeData Update(ActivityTypeData activityTypeData)
        {
            Log.WriteStartMethod();
            try
            {
                // Update validates in the same way as Add before any database work.
                this.ValidateDataObject(activityTypeData);

                this.ActivityTypeDal.Update(activityTypeData);

                return activityTypeData;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Removes an ActivityType from the database (DML)
        /// </summary>
        /// <param name="id">
        /// ActivityType ID.
        /// </param>
        public void Delete(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // The try/finally keeps the start and end log entries paired even if the delete
                // fails.
                this.ActivityTypeDal.Delete(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a specific ActivityType from the database by ID (DML)
        /// </summary>
        /// <param name="id">
        /// ActivityType ID.
        /// </param>
        /// <returns>ActivityType Data.</returns>
        public ActivityTypeData GetItem(long id)
        {
            Log.WriteStartMethod();
            try
            {
                // Reuses GetList with a single Id equals filter, so lookup by id follows the same
                // query path as any listing.
                ActivityTypeCriteria criteria = new ActivityTypeCriteria();
                criteria.Filters.Add(new CriteriaFilter<ActivityTypeProperty>(ActivityTypeProperty.Id, CriteriaFilterOperator.EqualTo, id));

                List<ActivityTypeData> ActivityTypeCollection = this.GetList(criteria);
                // An unknown id gives null rather than an exception; if several rows matched, only
                // the first is returned.
                return (ActivityTypeCollection.Count == 0) ? null : ActivityTypeCollection[0];
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a collection of ActivityType from the Jallavik database (DML)
        /// </summary>
        /// <param name="criteria">
        /// The criteria.
        /// </param>
        /// <returns>Activity type data.</returns>
        public List<ActivityTypeData> GetList(Criteria<ActivityTypeProperty> criteria)
        {
            Log.WriteStartMethod();
            try
            {
                return this.ActivityTypeDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Interface implementation method of GetList
        /// </summary>
        /// <param name="criteria">
        /// The criteria.
        /// </param>
        /// <returns>Activity type data.</returns>
        List<ActivityTypeData> IActivityType.GetListRef(ref Criteria<ActivityTypeProperty> criteria)
        {
            // Explicit interface member; the criteria is taken by ref but never reassigned, so the
            // caller's reference stays unchanged.
            return this.GetList(criteria);
        }
        #endregion
    } // End Public Class ActivityType
}
