/*
 * Reads and saves the adaptive image settings by forwarding to an IAdaptiveImageSetting service
 * that is fetched from ObjectFactory on first use and cached.
 */
using Jallavik.Cms.Settings.Mobile;
using Jallavik.Cms;
using static Jallavik.Cms.ObjectFactory;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Framework.Settings.Mobile
{
    public class AdaptiveImageSettingManager:CmsApi<DeviceBreakpointManager>
    {
        private IAdaptiveImageSetting _manager;
        private IAdaptiveImageSetting Manager
        {
            get
            {
                if (_manager == null)
                {
                    // No request information is given to this service, and neither method catches
                    // or logs exceptions.
                    _manager = ObjectFactory.Get<IAdaptiveImageSetting>();
                }

                return _manager;
            }
        }

        public AdaptiveImageSettingData GetSettings()
        {
            return Manager.GetSettings();
        }

        /// <summary>
        /// Updates the Adaptive image setting.
        /// </summary>
        /// <param name="setting">AdaptiveImageSettingData instance</param>
        public void SaveSettings(AdaptiveImageSettingData setting)
        {
            Manager.SaveSettings(setting);
        }
    }
}
