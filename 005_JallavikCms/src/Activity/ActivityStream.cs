namespace Jallavik.Cms.Activity
{
    using System.Collections.Generic;
    using Jallavik.Cms.Activity.DataIO;
    using Jallavik.Cms.Common;
    using Jallavik.Cms.Instrumentation;

    /// <summary>
    /// Provides the actual means to call the activity stream.
    /// </summary>
    public class ActivityStream : CmsBusinessObject, IActivityStream
    {
        #region declarations

        /// <summary>
        /// DataAccessLayer instance, wrapper for ADO.Net classes.
        /// </summary>
        private ActivityDal _dalInstance;

        #region Services

        /// <summary>
        /// Activity service.
        /// </summary>
        private IActivity _activityService;

        #endregion

        #endregion

        #region constructors

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStream" /> class.
        /// Constructor.
        /// Default constructor.
        /// </summary>
        public ActivityStream()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActivityStream" /> class.
        /// Constructor.
        /// </summary>
        /// <param name="requestInformation">
        /// Request information object.
        /// </param>
        public ActivityStream(EkRequestInformation requestInformation) 
            : base(requestInformation)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Gets the activity DAL.
        /// </summary>
        /// <value>The activity DAL object.</value>
        private ActivityDal ActivityDal
        {
            // The DAL is created lazily on first use and then reused, so RequestInformation must
            // be set before any method here reaches the database.
            get
            {
                if (this._dalInstance == null)
                {
                    // Throws instead of building a DAL without request information, because the
                    // DAL needs it for its connection.
                    if (this.RequestInformation == null)
                    {
                        throw new InvalidObjectException( "RequestInformation property must be set before using class.");
                    }

                    // The DAL is cached, so a later change to RequestInformation does not reach
                    // the DAL that was already built.
                    this._dalInstance = new ActivityDal(this.RequestInformation);
                }

                return this._dalInstance;
            }
        }

        /// <summary>
        /// Gets the activity service.
        /// </summary>
        /// <value>The activity service.</value>
        private IActivity ActivityService
        {
            // The activity service comes from ObjectFactory on first use and is kept for the life
            // of this object.
            get
            {
                if (this._activityService == null)
                {
                    this._activityService = ObjectFactory.GetActivity();
                }

                return this._activityService;
            }
        }
        #endregion Properties                

        #region Public Methods

        /// <summary>
        /// Sends the specified activity to streams.
        /// </summary>
        /// <param name="activityId">The activity id.</param>
        public void SendActivityToStreams(long activityId)
        {
            // A null result means the activity was deleted or its type has no message defined; in
            // either case nothing is sent.
            ActivityData activity = this.ActivityService.GetItem(activityId);
            if(activity == null )
            {
                // Only an info entry is logged and the call returns normally, so callers get no
                // error for a missing activity.
                Log.WriteInfo(string.Format("Cannot send activity to stream because Activity with id {0} cannot be found. The activity could have been deleted or a message for the activity type is not defined in the system.", activityId));
                return;
            }

            this.SendActivityToStreams(activity);
        }

        /// <summary>
        /// Sends the specified activity to streams.
        /// </summary>
        /// <param name="activity">The activity.</param>
        public void SendActivityToStreams(ActivityData activity)
        {
            // ActionUser must not be null here; the overload taking an id passes only activities
            // that the service found.
            this.ActivityDal.SendActivityToRegisteredUserStreams(activity.ObjectId, activity.ActivityTypeId, activity.ActionUser.Id, activity.ScopeObjectId, activity.Id);
        }

        /// <summary>
        /// Sends the activity to all streams.
        /// </summary>
        /// <param name="activityId">The activity id.</param>
        public void SendActivityToAllStreams(long activityId)
        {
        }

        /// <summary>
        /// Sends the activity to a specific user's stream.
        /// </summary>
        /// <param name="activityId">The activity id.</param>
        /// <param name="userId">The user id.</param>
        public void SendActivityToUsersStream(long activityId, long userId)
        {
            // Writes straight to one user's feed without checking that the activity exists.
            this.ActivityDal.AddActivityToUserFeed(activityId, userId);
        }

        /// <summary>
        /// Gets a user's activity feed.
        /// </summary>
        /// <param name="criteria">The criteria.</param>
        /// <param name="userId">The user id.</param>        
        /// <returns>System.Collections.Generic.List&lt;ActivityData&gt;.</returns>
        public List<ActivityData> GetUserActivityStream(Criteria<ActivityProperty> criteria, long userId)
        {
            Log.WriteStartMethod();
            try
            {
                // The try/finally makes sure the end-of-method log entry is written even when the
                // query throws.
                return this.ActivityDal.GetUserActivityList(criteria, userId);
            }
            finally
            {
                 Log.WriteEndMethod();
            }
        }
        #endregion
    }
}
