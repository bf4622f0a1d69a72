using Jallavik.Cms.Common;


namespace Jallavik.Cms.Common
{
    /// <summary>
    /// Sort and filter fields for content revisions.
    /// </summary>
    public enum ContentRevisionProperty
    {
        DateInserted,
        HistoryId,
        ContentId,
        DateCreated,
        FolderId,
        LanguageId,
        IsPublished,
        ContentType,
        IsArchived
    }
}
