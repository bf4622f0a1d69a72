/*
 * Manages per-user notification setting records through an IUserNotificationSetting service that
 * is created from ObjectFactory with RequestInformation on first use and reused afterwards.
 * Besides add, update, delete, get and criteria list, it forwards verification of a code against a
 * setting id. All calls pass straight through, so service exceptions reach the caller unlogged.
 */
using System.Collections.Generic;
using Jallavik.Cms.Notifications;
using Jallavik.Cms.Common;
using System.Web.Services;
using System.Web;

namespace Jallavik.Cms.Framework.Settings.Notifications
{
    public class UserNotificationSettingManager : CmsApi<UserNotificationSettingManager>
    {
        #region Constructors

        public UserNotificationSettingManager()
        {
        }

        public UserNotificationSettingManager(ApiAccessMode mode)
            : base(mode)
        {
        }

        #endregion

        #region Properties

        protected IUserNotificationSetting UserSettingService
        {
            get
            {
                // The factory runs only while the field is null, and the stored instance is
                // returned on every later read.
                return (_userSettingService ?? (_userSettingService = Jallavik.Cms.ObjectFactory.GetUserNotificationSetting(this.RequestInformation)));
            }
        }

        private IUserNotificationSetting _userSettingService;
        #endregion

        public UserNotificationSettingData Add(UserNotificationSettingData userSettingData)
        {
            return UserSettingService.Add(userSettingData);
        }

        public UserNotificationSettingData Update(UserNotificationSettingData userSettingData)
        {
            return UserSettingService.Update(userSettingData);
        }

        public void Delete(long id)
        {
            UserSettingService.Delete(id);
        }

        public UserNotificationSettingData GetItem(long id)
        {
            return UserSettingService.GetItem(id);
        }

        public List<UserNotificationSettingData> GetList(UserNotificationSettingCriteria criteria)
        {
            return UserSettingService.GetList(criteria);
        }

        public bool VerifyValidationCode(long userSettingId, string verificationCode)
        {
            // The true or false result comes straight from the service; this method adds no checks
            // on the code string.
            return UserSettingService.VerifyValidationCode(userSettingId, verificationCode);
        }
    }
}
