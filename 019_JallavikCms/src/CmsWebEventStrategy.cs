/*
 * Publishes calendar event activities and clears cached calendar events after changes. Adding an
 * event publishes a create activity, while updating it or adding a variance publishes an update
 * activity. Each of these handlers builds its own activity service from the event args' request
 * information. Update and delete also invalidate the "webevent:{id}" cache key after calling the
 * base handler. GetActivity chooses the activity type. When the event's path points at a group
 * calendar, it switches to the group variant of that type and scopes the activity to the group
 * calendar id parsed from the path.
 */
using System;
using System.Linq;
using Jallavik.Cms.Activity;
using Jallavik.Cms.Common;
using Jallavik.Cms.Extensibility;
using Jallavik.Cms.Common.Calendar;

namespace Jallavik.Cms
{
	public class CmsWebEventStrategy : WebEventStrategy
    {
        #region Private members
        private IActivity _activityService;
        private IActivity ActivityService
        {
            get
            {
                if (this._activityService == null)
                {
                    this._activityService = ObjectFactory.GetActivity();
                }
                return this._activityService;
            }
        }
        #endregion

        public override void OnAfterAdd(WebEventData eventData, CmsEventArgs eventArgs)
        {
            // isUpdate is false here, so GetActivity yields either CreateCalendarEvent or
            // CreateGroupCalendarEvent.
            ActivityData activity = GetActivity(eventData, false, eventArgs.RequestInformation);
            // A new activity service is built from this event's request information for each call,
            // rather than reusing the cached ActivityService property.
            IActivity activityManager = ObjectFactory.GetActivity(eventArgs.RequestInformation);
            if (activity != null)
            {
                activityManager.Publish(activity);
            }
        }

        public override void OnAfterDelete(long Id, CmsEventArgs eventArgs)
        {
            // The base handler runs first, then the cached copy of the deleted event is dropped.
            base.OnAfterDelete(Id, eventArgs);
            Context.Cache.Invalidate("webevent:" + Id);
        }

        public override void OnAfterUpdate(WebEventData eventData, CmsEventArgs eventArgs)
        {
            // The base handler runs before the cache is cleared and the activity is written.
            base.OnAfterUpdate(eventData, eventArgs);

            // Invalidate the cache
            Context.Cache.Invalidate("webevent:" + eventData.Id);

            // Write activities to stream
            ActivityData activity = GetActivity(eventData, true, eventArgs.RequestInformation);
            IActivity activityManager = ObjectFactory.GetActivity(eventArgs.RequestInformation);
            if (activity != null)
            {
                activityManager.Publish(activity);
            }
        }

        public override void OnAfterAddVariance(WebEventData eventData, CmsEventArgs eventArgs)
        {
            // A variance is published as an update: isUpdate is true, so the type is
            // UpdateCalendarEvent or UpdateGroupCalendarEvent.
            ActivityData activity = GetActivity(eventData, true, eventArgs.RequestInformation);
            IActivity activityManager = ObjectFactory.GetActivity(eventArgs.RequestInformation);
            if (activity != null)
            {
                activityManager.Publish(activity);
            }
        }

        #region Private methods

        /// <summary>
        /// Create activity data for a web event
        /// </summary>
        /// <param name="data">Webevent data</param>
        /// <param name="isUpdate">
        /// true, if the activity is create web event date for updating the event.
        /// false, if the activity is create web event data for creating the event.
        /// </param>
        /// <returns></returns>
        private ActivityData GetActivity(WebEventData data, bool isUpdate, EkRequestInformation requestInfo)
        {
            // The constructor takes the type, the object id (the event id) and the acting user id
            // from requestInfo; the type starts as CreateCalendarEvent and is overwritten below as
            // needed.
            ActivityData activity = new ActivityData((long)EkEnumeration.CmsActivityType.CreateCalendarEvent, data.Id, requestInfo.UserId);

            if (isUpdate) { activity.ActivityTypeId = (long)EkEnumeration.CmsActivityType.UpdateCalendarEvent; }

            // Write the create group activity
            if (data.Path.Contains("\\ekCalendar") && data.Path.Contains("_g\\"))
            {
                // The group calendar id is the text before the first "_g\". For the path
                // \57_g\ekCalendar, IndexOf gives 3, Substring(0, 3) is \57, and TrimStart leaves
                // 57.
                int indexOf = data.Path.IndexOf("_g\\");
                string folderIdStr = data.Path.Substring(0, indexOf).TrimStart(new char[] { '\\' });
                long groupCalendarId = 0;
                // A failed parse leaves groupCalendarId at 0, so the check below fails and the
                // activity stays a non-group create or update.
                long.TryParse(folderIdStr, out groupCalendarId);
                if (groupCalendarId > 0)
                {
                    // Only group calendar events get a ScopeObjectId; the group type then replaces
                    // the type chosen at the start.
                    activity.ScopeObjectId = groupCalendarId;
                    if (isUpdate)
                    {
                        activity.ActivityTypeId = (long)EkEnumeration.CmsActivityType.UpdateGroupCalendarEvent;
                    }
                    else
                    {
                        activity.ActivityTypeId = (long)EkEnumeration.CmsActivityType.CreateGroupCalendarEvent;
                    }
                }
            }
            return activity;
        }

        #endregion				
    }
}
