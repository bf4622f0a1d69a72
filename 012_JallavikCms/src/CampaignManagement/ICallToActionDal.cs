/*
 * Data access for calls to action: listing them by criteria, optionally against a given table and
 * column map or in preview mode, filling an object from a data reader, and saving and deleting
 * records.
 */
namespace Jallavik.Cms.CampaignManagement
{
    #region Using Directives

    using System.Collections.Generic;

    using Jallavik.Cms.Common;

    using System.Data;

    #endregion

    /// <summary>
    /// Defines a set methods for accessing Jallavik Collection API methods.
    /// </summary>
    public interface ICallToActionDal
    {
        List<CallToActionData> GetPreviewList(Criteria<CallToActionProperty> criteria);
        List<CallToActionData> GetList(Criteria<CallToActionProperty> criteria);
        List<CallToActionData> GetList(Criteria<CallToActionProperty> criteria, bool filterNonReadableContent, string tableName, Dictionary<CallToActionProperty, string> columnMap, bool previewMode = false);
        /// <summary>
        /// The new() constraint lets the implementation create a T, a CallToActionData or a subtype
        /// of it, for each row it reads.
        /// </summary>
        List<CallToActionData> GetList<T>(Criteria<CallToActionProperty> criteria, bool filterNonReadableContent, string tableName, Dictionary<CallToActionProperty, string> columnMap, bool previewMode = false) where T : CallToActionData, new();
        CallToActionData MapSqlReaderDataToCtaData(CallToActionData callToActionData, IDataReader reader);
        void AddOrUpdateCTAData(CallToActionData callToActionData, bool isPublished = true);
        void DeleteCTAData(long id);
    }
}
