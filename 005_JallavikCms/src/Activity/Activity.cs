using Jallavik.Cms.Common;
using Jallavik.Cms.Core;
using Jallavik.Cms.DataIO;
using Jallavik.Cms.Extensibility;
using AA = Jallavik.Cms.Activity.DataIO;
using System;
using System.Collections.Generic;
using System.Linq;
using Jallavik.Cms.Instrumentation;

namespace Jallavik.Cms.Activity
{
    /// <summary>
    /// Manages CMS activities such as content being edited, modified or viewed
    /// </summary>
    public class Activity : CmsBusinessObject, IActivity
    {
        //private data members
        private const string RequestInformationMustBeSetMessage = "RequestInformation property must be set before using class.";
        private const long ActivityPublishingSettingId = 1;
        private const long ActivityEmailReplySettingId = 2;
        private AA.ActivityDal _dalInstance;
        private ISiteSetting _siteSetting;
        private List<ActivityStrategy> _activityStrategyList;

        //constructors
        public Activity() { }
        public Activity(EkRequestInformation requestInformation) : base(requestInformation) { }

        #region private helpers

        private AA.ActivityDal ActivityDal
        {
            get
            {
                if (_dalInstance == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException(RequestInformationMustBeSetMessage);
                    }
                    _dalInstance = new AA.ActivityDal(RequestInformation);
                }
                return _dalInstance;
            }
        }
        private ISiteSetting SiteSettings
        {
            get
            {
                if (_siteSetting == null)
                {
                    if (RequestInformation == null)
                    {
                        throw new InvalidObjectException(RequestInformationMustBeSetMessage);
                    }
                    _siteSetting = ObjectFactory.GetSiteSetting(RequestInformation);
                }
                return _siteSetting;
            }
        }
        #endregion

        #region managing activities
        /// <summary>
        /// Add an activity based on the parameters specified by the Activity
        /// </summary>
        /// <returns>The new activity</returns>
        /// <remarks>This is just a wrapper class around the update method.</remarks>
        public ActivityData Add(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                return Update(activity);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Update the activity based on the parameters specified by the Activity
        /// </summary>
        /// <returns>The new activity</returns>
        public ActivityData Update(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                //Data Validation NOTE:  THIS VALIDATION DOES NOT INCLUDE:
                //ATTRIBUTE validation
                ValidateDataObject(activity);

                //class specific validation
                ValidateUser(activity);

                //use a transaction for the saving of the activity record and message record
                using (CmsTransactionManager transaction = ActivityDal.BeginTransaction())
                {
                    try
                    {
                        //save the activity and message
                        ActivityDal.Save(activity, transaction.Transaction);
                        if (!string.IsNullOrEmpty(activity.Message) && activity.Id > 0) //if there is a message passed in, save it
                        {
                            ActivityDal.SaveActivityMessage(activity.Id, activity.LanguageId, activity.Message, transaction.Transaction);
                        }
                        transaction.Commit();
                        OnAfterUpdateActivity(activity);
                        return activity;
                    }
                    catch (Exception ex)
                    {
                        if (transaction != null) //check just in case	
                        {
                            transaction.Rollback();
                        }
                        EkException.LogException(ex);
                        throw;
                    }
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes an activity based on an identifier
        /// </summary>
        /// <param name="id">The identifier of the activity that will be deleted</param>
        public void Delete(long id)
        {
            if (!IsLicensed(RequestInformation))
                return;

            ActivityData activity = GetItem(id);

            Log.WriteStartMethod();
            try
            {
                ValidateUser(activity);
                ActivityDal.Delete(id);
                OnAfterDeleteActivity(id);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Stores a message for an activity. This should be called immediately following the initial save of an activity.
        /// If the activity has not been yet committed to the database, it may throw a database level constraint error.
        /// At this point, messages are not transferable to a different foreign key/ activity.
        /// </summary>
        /// <param name="activityId">The id of the Activity</param>
        /// <param name="languageId">The locale id for the new message</param>
        /// <param name="message">The localized messaged</param>
        public void AddActivityMessage(long activityId, int languageId, string message)
        {
            if (!IsLicensed(RequestInformation))
                return;

            Log.WriteStartMethod();
            try
            {
                ActivityDal.SaveActivityMessage(activityId, languageId, message);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Stores a message for an activity
        /// </summary>
        /// <param name="activityId">The id of the Activity</param>
        /// <param name="languageId">The locale id for the new message</param>
        /// <param name="message">The localized messaged</param>
        public void UpdateActivityMessage(long activityId, int languageId, string message)
        {
            if (!IsLicensed(RequestInformation))
                return;

            Log.WriteStartMethod();
            try
            {
                ActivityDal.SaveActivityMessage(activityId, languageId, message);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Deletes activity records up to a specified date
        /// </summary>
        /// <param name="purgeDate">The System.DateTime for which you would like to delete activity records for</param>
        public void PurgeActivity(System.DateTime purgeDate)
        {
            Log.WriteStartMethod();
            try
            {
                //Only Admin should call this method from the API
                if (IsAdmin())
                {
                    ActivityDal.PurgeActivity(purgeDate);
                }
                else
                {
                    throw new CmsException(GetMessage("com: user does not have permission"));
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion

        #region fetching activities
        /// <summary>
        /// Returns the Activity specified by the Activity Identifier
        /// </summary>
        /// <param name="id">The Activity Identifier</param>
        /// <returns>The Activity</returns>
        public ActivityData GetItem(long id)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                ActivityCriteria criteria = new ActivityCriteria();
                criteria.AddFilter(ActivityProperty.Id, CriteriaFilterOperator.EqualTo, id);
                List<ActivityData> list = GetList(criteria);
                if (list.Count > 0)
                    return list[0];
                else
                    return null;
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Returns a a list of Activities based on the specified parameters
        /// </summary>
        /// <param name="criteria">The filter parameters</param>
        /// <returns>A list of Activities</returns>
        public List<ActivityData> GetList(Criteria<ActivityProperty> criteria)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                return ActivityDal.GetList(criteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets a list of activities
        /// </summary>
        /// <param name="criteria">Criteria</param>
        /// <returns>A list of Activities</returns>
        List<ActivityData> IActivity.GetListRef(ref Criteria<ActivityProperty> criteria)
        {
            return GetList(criteria);
        }

        /// <summary>
        /// Returns a list of Activities for a user id
        /// </summary>
        /// <param name="userId">The id of the user for a list of activities will be queried for</param>
        /// <param name="pagingInfo">The paging info for the list</param>
        /// <param name="returnCommentCount">The number of comments to return for an activity. To return all comments, set this value to 0 (zero).</param>
        /// <returns></returns>
        public List<ActivityData> GetListForUser(long userId, PagingInfo pagingInfo, int returnCommentCount)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                if (!ActivityDal.CanViewActivityList(userId, RequestInformation.UserId)) //Check security
                {
                    return new List<ActivityData>();
                }
                //build criteria which will be used for all types of activity messages
                ActivityCriteria commonCriteria = new ActivityCriteria();
                commonCriteria.OrderByField = ActivityProperty.CreatedDate;
                commonCriteria.OrderByDirection = EkEnumeration.OrderByDirection.Ascending;

                commonCriteria.ReturnCommentCount = returnCommentCount;
                //note: all the filter groups should return records.
                commonCriteria.Condition = LogicalOperation.Or;
                commonCriteria.PagingInfo = pagingInfo;
                CriteriaFilterGroup<ActivityProperty> filterGroup;

                //activities about the user
                filterGroup = new CriteriaFilterGroup<ActivityProperty>();
                filterGroup.Condition = LogicalOperation.And;
                filterGroup.AddFilter(ActivityProperty.ObjectId, CriteriaFilterOperator.EqualTo, userId);
                filterGroup.AddFilter(ActivityProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                filterGroup.AddFilter(ActivityProperty.SiteId, CriteriaFilterOperator.EqualTo, ActivityDal.GetSiteId());
                commonCriteria.FilterGroups.Add(filterGroup);

                //activities the user initiated
                filterGroup = new CriteriaFilterGroup<ActivityProperty>();
                filterGroup.Condition = LogicalOperation.And;
                filterGroup.AddFilter(ActivityProperty.ObjectTypeId, CriteriaFilterOperator.EqualTo, EkEnumeration.ActivityObjectType.User);
                filterGroup.AddFilter(ActivityProperty.ActionUserId, CriteriaFilterOperator.EqualTo, userId);
                filterGroup.AddFilter(ActivityProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                commonCriteria.FilterGroups.Add(filterGroup);

                //topic notifications
                filterGroup = new CriteriaFilterGroup<ActivityProperty>();
                filterGroup.Condition = LogicalOperation.And;
                filterGroup.AddFilter(ActivityProperty.ObjectTypeId, CriteriaFilterOperator.EqualTo, EkEnumeration.ActivityObjectType.Topic);
                filterGroup.AddFilter(ActivityProperty.ActionUserId, CriteriaFilterOperator.EqualTo, userId);
                filterGroup.AddFilter(ActivityProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                commonCriteria.FilterGroups.Add(filterGroup);

                //also return messages which apply to "Everyone" (established by sending no recipient list)
                filterGroup = new CriteriaFilterGroup<ActivityProperty>();
                filterGroup.Condition = LogicalOperation.And;
                filterGroup.AddFilter(ActivityProperty.ActivityScopeId, CriteriaFilterOperator.EqualTo, EkEnumeration.ActivityScope.GlobalMessage);
                filterGroup.AddFilter(ActivityProperty.CreatedBy, CriteriaFilterOperator.EqualTo, userId);
                filterGroup.AddFilter(ActivityProperty.LanguageId, CriteriaFilterOperator.EqualTo, RequestInformation.ContentLanguage);
                commonCriteria.FilterGroups.Add(filterGroup);

                return ActivityDal.GetList(commonCriteria);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion


        #region activity notifications/ subscriptions
        public void Publish(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return;

            Log.WriteStartMethod();
            try
            {
                if (!IsActivityPublishingEnabled)
                    return;

                //Save the activity message
                try
                {
                    Add(activity);
                }
                catch (Exception addException)
                {
                    Log.WriteError("Error publishing activity. \r\n" + addException.ToString());
                    throw;
                }

                // Do all notifications in the background.
                try
                {
                    if (activity.Id > 0)
                    {
                        PublishActivity(activity);
                    }
                }
                catch (Exception ex)
                {
                    Log.WriteError("Error sending activity notifications. \r\n" + ex.ToString());
                }
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        private void PublishActivity(ActivityData activity)
        {
            ObjectFactory.GetActivityQueue().Queue(activity);
        }

        public bool IsActivityPublishingEnabled
        {
            get
            {
                SiteSettingData setting = SiteSettings.GetItem(ActivityPublishingSettingId);
                if (setting == null)
                    return false;
                return setting.GetBoolValue();
            }
        }

        public bool IsSiteActivityPublishingEnabled(long siteId)
        {
            SiteSettingData setting = SiteSettings.GetItem(ActivityPublishingSettingId, siteId);
            if (setting == null)
                return false;
            return setting.GetBoolValue();
        }

        public void EnableActivityPublishing(long siteId = 0)
        {
            if (!IsLicensed(RequestInformation))
                return;
            Log.WriteStartMethod();
            try
            {
                if (IsSiteActivityPublishingEnabled(siteId))
                    return;

                //since the call to enable activity posting can occur after installation
                //AND because users can be created after the xml registration call to this method,
                //we need to set the default prefrences in the ModuleUser table when this method
                //is called to cover users who were created after install.
                ActivityDal.SetupDefaultPreferencesForAllUsers();

                SiteSettingData setting = SiteSettings.GetItem(ActivityPublishingSettingId, siteId);
                if (setting == null)
                    setting = new SiteSettingData(ActivityPublishingSettingId, false.ToString());
                setting.Value = true.ToString();
                SiteSettings.Update(setting);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void DisableActivityPublishing(long siteId = 0)
        {
            if (!IsLicensed(RequestInformation))
                return;
            Log.WriteStartMethod();
            try
            {
                if (!IsSiteActivityPublishingEnabled(siteId))
                    return;

                SiteSettingData setting = SiteSettings.GetItem(ActivityPublishingSettingId, siteId);
                if (setting == null)
                    setting = new SiteSettingData(ActivityPublishingSettingId, false.ToString());
                setting.Value = false.ToString();
                SiteSettings.Update(setting);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public bool IsActivityEmailReplyEnabled
        {
            get
            {
                SiteSettingData setting = SiteSettings.GetItem(ActivityEmailReplySettingId);
                if (setting == null)
                    return false;
                return setting.GetBoolValue();
            }
        }

        public bool IsSiteActivityEmailReplyEnabled(long siteId = 0)
        {
            SiteSettingData setting = SiteSettings.GetItem(ActivityEmailReplySettingId, siteId);
            if (setting == null)
                return false;
            return setting.GetBoolValue();
        }

        public void EnableActivityEmailReply(long siteId = 0)
        {
            if (!IsLicensed(RequestInformation))
                return;
            Log.WriteStartMethod();
            try
            {
                if (IsSiteActivityEmailReplyEnabled(siteId))
                    return;

                SiteSettingData setting = SiteSettings.GetItem(ActivityEmailReplySettingId, siteId);
                if (setting == null)
                    setting = new SiteSettingData(ActivityEmailReplySettingId, false.ToString());
                setting.Value = true.ToString();
                SiteSettings.Update(setting);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        public void DisableActivityEmailReply(long siteId = 0)
        {
            if (!IsLicensed(RequestInformation))
                return;
            Log.WriteStartMethod();
            try
            {
                if (!IsSiteActivityEmailReplyEnabled(siteId))
                    return;

                SiteSettingData setting = SiteSettings.GetItem(ActivityEmailReplySettingId, siteId);
                if (setting == null)
                    setting = new SiteSettingData(ActivityEmailReplySettingId, false.ToString());
                setting.Value = false.ToString();
                SiteSettings.Update(setting);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Gets the message templates to use for an activity based on its activity type,
        /// with the context of the activity in place.
        /// </summary>
        /// <param name="activity">The activity to get the messages for</param>
        /// <returns>A set of message templates appropriate for the specified activity</returns>
        public Jallavik.Cms.Messaging.CmsMessageDataCollection GetActivityMessageTemplateCollection(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Log.WriteStartMethod();
            try
            {
                long messageType = GetMessageTypeForActivity(activity);
                // activities without notifications may not have a message mapping.
                // no need to error in this case, just return an empty collection.  
                if (messageType == 0)
                    return new Jallavik.Cms.Messaging.CmsMessageDataCollection();

                return ObjectFactory.GetCmsMessage().GetDefaultItemByType(messageType, activity.SiteId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }

        /// <summary>
        /// Clones the default message templates for the specified activity, 
        /// populates their placeholders for the context of the activity, 
        /// and copies the formatted activity notification content to the ActivityMessage table
        /// for transmission in notifications.
        /// </summary>
        /// <param name="activity">The activity to prepare the templates for</param>
        /// <returns>Returns the set of messages ready for transmission</returns>
        public Jallavik.Cms.Messaging.CmsMessageDataCollection PrepareActivityTemplateMessages(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return null;

            Jallavik.Cms.Messaging.CmsMessageDataCollection messageSet = GetActivityMessageTemplateCollection(activity);
            if (messageSet.Count == 0)
            {
                Log.WriteWarning(String.Format("No notification messages were available for the activity: {0}\r\n", activity.ActivityTypeId.ToString()));
                return messageSet;
            }
            FormatMessageTemplates(messageSet, activity);

            // Stash the formatted activity notification content to the ActivityMessage table
            foreach (Jallavik.Cms.Messaging.CmsMessageData message in messageSet)
            {
                AddActivityMessage(activity.Id, message.LanguageId, string.IsNullOrEmpty(message.HtmlBody) ? message.TextBody : message.HtmlBody);
            }
            return messageSet;
        }

        private void FormatMessageTemplates(Jallavik.Cms.Messaging.CmsMessageDataCollection messages, ActivityData activity)
        {
            Jallavik.Cms.Messaging.MessageFormatting.MessageTemplateFormatter formatter = new Messaging.MessageFormatting.MessageTemplateFormatter();
            foreach (var message in messages)
            {
                message.Subject = formatter.Format(activity, message.LanguageId, message.Subject);
                message.HtmlBody = formatter.Format(activity, message.LanguageId, message.HtmlBody);
                message.TextBody = formatter.Format(activity, message.LanguageId, message.TextBody);
            }
        }

        private long GetMessageTypeForActivity(ActivityData activity)
        {
            if (!IsLicensed(RequestInformation))
                return 0;

            Log.WriteStartMethod();
            try
            {
                return ActivityMessageTypeMap.GetInstance().GetMessageType(activity.ActivityTypeId);
            }
            finally
            {
                Log.WriteEndMethod();
            }
        }
        #endregion



        protected override void ValidateDataObject<T>(CmsData<T> data)
        {
            ActivityData activity = (data as ActivityData);
            activity.SiteId = ActivityDal.GetSiteId();
            if (!string.IsNullOrEmpty(activity.Message) && activity.LanguageId <= 0)
            {
                activity.LanguageId = RequestInformation.ContentLanguage;
            }

            base.ValidateDataObject(data);
        }
        #region private helpers


        private static bool IsLicensed(EkRequestInformation requestInfo)
        {
            return Jallavik.Cms.DataIO.LicenseManager.LicenseManager.IsFeatureEnable(requestInfo, Jallavik.Cms.DataIO.LicenseManager.Feature.Activity);
        }

        private void ValidateUser(ActivityData activity)
        {
            if (this.User.GetActiveUserbyID(activity.ActionUser.Id).Count < 1)
            {
                throw new CmsException("Invalid User ID.");
            }
            if (RequestInformation.UserId == 0)  //nobody be loggedin
                throw new CmsException(GetMessage("com: user does not have permission"));

            if (!IsAdmin() && RequestInformation.UserId > 0 && RequestInformation.IsMembershipUser == 1 && RequestInformation.UserId != activity.ActionUser.Id) // if called by a membership user the userid has to be same as logged in user
                throw new CmsException(GetMessage("com: user does not have permission"));
        }

        protected List<ActivityStrategy> ActivityStrategyList
        {
            get
            {
                if (_activityStrategyList == null)
                {
                    _activityStrategyList = ObjectFactory.GetStrategyList<ActivityStrategy>("Activity");
                }

                return _activityStrategyList;
            }
        }

        protected void OnAfterDeleteActivity(long id)
        {
            foreach (var strategy in ActivityStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(id, RequestInformation);
                strategy.OnAfterDeleteActivity(id, args);
            }
        }

        protected void OnAfterUpdateActivity(ActivityData activity)
        {
            foreach (var strategy in ActivityStrategyList)
            {
                CmsEventArgs args = new CmsEventArgs(activity.Id, RequestInformation);
                strategy.OnAfterUpdateActivity(activity, args);
            }
        }

        #endregion
    }
}
