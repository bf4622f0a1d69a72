/*
 * Forwards notification publish preferences to an INotificationPublishPreference service: per-user
 * activity type lists, a default list, and a check of whether a user may publish a given activity
 * type. The service comes from ObjectFactory with RequestInformation and is cached after the first
 * read of GetInstance. Nothing is caught or logged here.
 */
using System.Collections.Generic;
using Jallavik.Cms.Notifications;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.Notifications
{
    public class NotificationPublishPreferenceManager : CmsApi<NotificationPublishPreferenceManager>
    {
        #region Constructors

        public NotificationPublishPreferenceManager()
        {
        }

        public NotificationPublishPreferenceManager(ApiAccessMode mode)
            : base (mode)
        {
        }

        #endregion

        #region Properties

        /// <summary>
        /// Despite its name, this is a property, not a method; it creates the service once and
        /// returns the cached instance on every later read.
        /// </summary>
        private INotificationPublishPreference GetInstance
        {
            get
            {
                if ( _NotificationPublishPreference == null )
                {
                    _NotificationPublishPreference = Cms.ObjectFactory.GetNotificationPublishPreference( RequestInformation );
                }
                return _NotificationPublishPreference;
            }
        }

        private INotificationPublishPreference _NotificationPublishPreference;
        #endregion



        public void Add(long userId, List<long> ActivityTypeIdList)
        {
            GetInstance.Add(userId, ActivityTypeIdList);
        }

        /// <summary>
        /// Returns the service's answer directly; this class adds no default of its own.
        /// </summary>
        public bool AllowPublication(long userId, long activityTypeId)
        {
            return GetInstance.AllowPublication(userId, activityTypeId);
        }

        public List<NotificationPublishPreferenceData> GetDefaultList()
        {
            return GetInstance.GetDefaultList();
        }

        public void UpdateDefaultPreferences(List<long> ActivityTypeIdList)
        {
            GetInstance.UpdateDefaultPreferences(ActivityTypeIdList);
        }

        public List<NotificationPublishPreferenceData> GetList(long userId)
        {
            return GetInstance.GetList(userId);
        }
    }
}
