/*
 * Manager for user custom properties built on CmsApi. On first use it obtains an
 * ICustomPropertyManager from ObjectFactory for the current RequestInformation and caches it. Each
 * operation forwards to that service, logs any exception through EkException.LogException and
 * rethrows it unchanged. Add also copies the returned record's ID onto the caller's object.
 */
using System;
using System.Collections.Generic;
using Jallavik.Cms.Common;
using Jallavik.Cms.Core.CustomProperty;
using Jallavik.Cms.Settings;
using Jallavik.Cms.User;

namespace Jallavik.Cms.Framework.Settings
{
    public class CustomPropertyManager : CmsApi<CustomPropertyManager>
    {
        private ICustomPropertyManager _customPropertyManagerService;

        public CustomPropertyManager() {}
        public CustomPropertyManager(ApiAccessMode mode) : base(mode) {}

        protected ICustomPropertyManager CustomPropertyManagerService
        {
            get
            {
                if (_customPropertyManagerService == null)
                {
                    // The assignment expression both stores and returns the new instance, so the
                    // first call and every later call give back the same object.
                    return _customPropertyManagerService = ObjectFactory.GetCustomPropertyManager(RequestInformation);
                }
                return _customPropertyManagerService;
            }
        }

        public UserCustomPropertyData Add(UserCustomPropertyData UCPData)
        {
            try
            {
                // The key is read from the returned item's ID and written to the argument's Id
                // through its CmsData<UserCustomPropertyData> view. A returned ID of 31 becomes
                // the argument's Id, so the caller's instance carries the key even if the return
                // value is dropped.
                var tempItem = CustomPropertyManagerService.Add(UCPData);
                ((CmsData<UserCustomPropertyData>)UCPData).Id = tempItem.ID;
                return tempItem;
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public UserCustomPropertyData Update(UserCustomPropertyData UCPData)
        {
            try
            {
                return CustomPropertyManagerService.Update(UCPData);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public void Delete(long id)
        {
            try
            {
                CustomPropertyManagerService.Delete(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public UserCustomPropertyData GetItem(long id)
        {
            try
            {
                return CustomPropertyManagerService.GetItem(id);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

        public List<UserCustomPropertyData> GetList(CustomPropertyCriteria criteria)
        {
            try
            {
                return CustomPropertyManagerService.GetList(criteria);
            }
            catch (Exception ex)
            {
                EkException.LogException(ex);
                throw;
            }
        }

    }
}
