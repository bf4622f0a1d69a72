using Microsoft.Practices.EnterpriseLibrary.Validation;

namespace Jallavik.Cms
{
    /// <summary>
    /// Describes the intent of the Jallavik.Cms.CmsBaseData basic serializable object.
    /// </summary>
    /// <typeparam name="T">The supporting class</typeparam>
    /// <see cref="CmsBaseData"/>
    public interface ICmsBaseData<T>
        where T: class
    {
        /// <summary>
        /// Jallavik's implementation of Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults
        /// </summary>
        /// <example>
        /// //// Checking Validation result in CRUD operations.
        ///Jallavik.Cms.Library.EkLibrary library = new Jallavik.Cms.Library.EkLibrary();
        ///Jallavik.Cms.Analytics.ConfigurationData configDL = new Jallavik.Cms.Analytics.ConfigurationData();
        ///Jallavik.Cms.Analytics.TrackingItem ti = new Jallavik.Cms.Analytics.TrackingItem();
        ///System.Text.StringBuilder validationMessage = new System.Text.StringBuilder();
        ///
        /////Test Update.
        ///Jallavik.Cms.ContentAPI _contentApi = new Jallavik.Cms.ContentAPI();
        ///ti = _contentApi.EkContentRef.GetTrackingData(123);
        ///configDL.Id = 0;// 0 for adding record, AssetId otherwise.
        ///configDL.AssetType = _configdataDL.AssetType;
        ///configDL.AssetId = ti.ContentId;
        ///configDL.IsEnabled = true;
        ///configDL.StartDate = DateTime.UtcNow;
        ///configDL.FolderId = _configdataDL.FolderId;
        ///configDL.FolderPath = _configdataDL.FolderPath;
        ///if (_configdataDL.TrackingList != null)
        ///{
        ///    foreach (Jallavik.Cms.Analytics.TrackingKeysData tk in _configdataDL.TrackingList)
        ///    {
        ///        //found in config and exists in Tracking keys
        ///        if (tk.Id != 0)
        ///        {
        ///            configDL.TrackingList.Add(tk);
        ///        }
        ///    }
        ///}
        ///Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResults vrs = configDL.Validate();
        ///
        ///if (vrs.IsValid)
        ///{
        ///    _configDataRef.Update(configDL);
        ///}
        ///else
        ///{
        ///    foreach (Microsoft.Practices.EnterpriseLibrary.Validation.ValidationResult vr in vrs)
        ///    {
        ///        validationMessage.AppendLine(vr.Message);
        ///    }
        ///}
        ///jsClientMessage.InnerText = Globalization.jsString(validationMessage.ToString());
        /// </example>
        ValidationResults Validate();
    }
}
