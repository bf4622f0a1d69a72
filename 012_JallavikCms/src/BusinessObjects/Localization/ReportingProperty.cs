/*
 * Numbers the columns of a localization report, from Title at 0 to TemplateIsPageBuilder at 24.
 * Since none has an initializer, inserting a member shifts every later number, and the default
 * value is Title.
 */
namespace Jallavik.Cms.BusinessObjects.Localization
{
    /// <summary>
    /// Defines the properties of a localization report.
    /// </summary>
    public enum ReportingProperty
    {
        Title,
        ContentLocalizationState,
        ContentStatus,
        TranslationStatus,
        LastModified,
        DateCreated,
        ContentId,
        AuthorId,
        AuthorDisplayName,
        AssetVersion,
        FolderId,
        LanguageId,
        Locale,
        AuthorFirstName,
        AuthorLastName,
        ContentType,
        ContentSubType,
        FolderPath,
        SmartformId,
        SmartformTitle,
        TemplateId,
        TemplateFileName,
        TemplateType,
        TemplateSubType,
        TemplateIsPageBuilder,
    }
}
