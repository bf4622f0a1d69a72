/*
 * Reads and saves the adaptive image settings through ServiceInstance, built from the
 * AdaptiveImageSetting.svc name. Both calls sit in try/finally, so CloseService runs even when the
 * service throws.
 */
namespace Jallavik.Cms.Framework.Services.Settings.Mobile
{
    using System.ServiceModel;

    using Jallavik.Cms.Settings.Mobile;

    using Microsoft.Practices.Unity;

    public class AdaptiveImageSetting : ServiceClient<IAdaptiveImageSetting>, IAdaptiveImageSetting
    {
        [InjectionConstructor]
        public AdaptiveImageSetting()
            : base("AdaptiveImageSetting.svc")
        {
        }

        public AdaptiveImageSetting(string authenticationToken)
            : base("AdaptiveImageSetting.svc", authenticationToken)
        {
        }

        /// <summary>
        /// OperationContract is the WCF attribute that marks a service operation; GetSettings
        /// returns the service's settings object as it is.
        /// </summary>
        [OperationContract]
        public AdaptiveImageSettingData GetSettings()
        {
            try
            {
                return this.ServiceInstance.GetSettings();
            }
            finally
            {
                this.CloseService();
            }
        }

        [OperationContract]
        public void SaveSettings(AdaptiveImageSettingData setting)
        {
            try
            {
                // Returns nothing, so any values the service changes while saving are not passed
                // back to the caller.
                this.ServiceInstance.SaveSettings(setting);
            }
            finally
            {
                this.CloseService();
            }
        }
    }

}
