namespace Jallavik.Cms.BusinessObjects.Localization
{
    using System.Collections.Generic;

    using Jallavik.Cms.Localization;

    /// <summary>
    /// Defines methods for exporting content for translation and reporting on it.
    /// </summary>
    public interface ILocalizationManager : ICmsObject
    {
        /// <summary>
        /// Starts an export for translation and returns its id.
        /// </summary>
        long StartExportForTranslation(LocalizationExportJob job);
        List<ReportingData> GetReport(ReportingCriteria criteria);
    }
}
