namespace Jallavik.Cms.BusinessObjects.Settings.Mobile
{
    using DataIO = Jallavik.Cms.Settings.DataIO;
    using Mobile = Jallavik.Cms.Settings.Mobile;

    /// <summary>
    /// The site's adaptive image settings (the one record the data layer keeps); read and written
    /// as they are.
    /// </summary>
    public class AdaptiveImageSetting : CmsBusinessObject, Mobile.IAdaptiveImageSetting
    {
        private DataIO.AdaptiveImageSettingDAL _managerDataIO;
        private DataIO.AdaptiveImageSettingDAL managerDataIO
        {
            get { return this._managerDataIO ?? (_managerDataIO = new DataIO.AdaptiveImageSettingDAL(this.RequestInformation)); }
        }

        public Mobile.AdaptiveImageSettingData GetSettings()
        {
            return this.managerDataIO.GetSettings();
        }

        public void SaveSettings(Mobile.AdaptiveImageSettingData setting)
        {
            this.managerDataIO.SaveSettings(setting);
        }
    }
}
