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
        IsArchived,
        /// <summary>
        /// The names the content DAL uses: the first ones name the members above, the others are columns of the revision view.
        /// </summary>
        Id = ContentId,
        DateHistoryInserted = DateInserted,
        Title = IsArchived + 1,
        Html,
        Status,
        HistoryComment,
        DateModified,
        FirstName,
        LastName,
        GoLiveDate,
        ContentText,
        Teaser,
        EndDate,
        ApprovedIds,
        EndDateAction,
        AssetId,
        AssetVersion,
        UserId,
        ManualAlias,
        XmlConfigId,
        TemplateConfigId,
        Image,
        DisplayDate
    }
}
