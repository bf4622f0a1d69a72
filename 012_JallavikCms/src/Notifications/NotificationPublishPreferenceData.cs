/*
 * Holds one activity type's publish toggle and scope. It also serves as a comparer that sorts such
 * entries by scope so that Event-scoped types come first.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Notifications
{
    /// <summary>
    /// <see cref="NotificationPublishPreferenceData"/> 
    /// 
    /// For more information on manipulating Notification Agent Settings see the <see cref="NotificationAgentSettingsManager"/>
    /// </summary>    
    [Serializable]
    public class NotificationPublishPreferenceData : IComparer<NotificationPublishPreferenceData>
    {
        #region Fields
        public long ActivityTypeId{get;set;}

        public string ActivityTypeName{get;set;}

        public bool IsEnabled{get;set;}

        public EkEnumeration.ActivityScope ActivityTypeScope {get;set;}          

        #endregion


        #region Constructors

        public NotificationPublishPreferenceData()
        {
        }
               
        #endregion


        #region IComparer Implementation

        public int Compare(NotificationPublishPreferenceData x, NotificationPublishPreferenceData y)
        {

            // Only Event is singled out, and the comparer instance ignores its own fields.
            // Example: x Event, y another scope gives -1; reversed gives 1. Two non-Event scopes
            // compare equal, so their order is left to the sort. A null x or y throws
            // NullReferenceException.
            if (x.ActivityTypeScope == y.ActivityTypeScope)
                return 0;
            else if (x.ActivityTypeScope == EkEnumeration.ActivityScope.Event)
                return -1;
            else
                return 1;

        }

        #endregion
    }

}
