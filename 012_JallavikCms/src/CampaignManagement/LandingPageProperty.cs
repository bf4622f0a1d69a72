/*
 * Numbers the landing page fields used by LandingPageCriteria. The first block runs from Id at 0
 * to ResultPageManifestId at 28, the second from EndDateAction at 29 to ResultPageId at 38, and
 * the last block gives second names to existing members.
 */
#region Using Directives

using System;

#endregion

namespace Jallavik.Cms.CampaignManagement
{
    [Serializable]
    public enum LandingPageProperty
    {
        Id,
        FolderId,
        FolderName,
        Title,
        Status,
        Type,
        LanguageId,
        DateCreated,
        DateModified,
        UserId,
        LastEditorLastName,
        LastEditorFirstName,
        IsPublished,
        GoLiveDate,
        EndDate,
        ExpireDate,
        Path,
        ContentPath,
        IsArchived,
        EndDateActionType,
        ExternalTypeId,
        InternalNotes,
        ManifestId,
        SuccessCriteria,
        TitleMetadata,
        DescriptionMetadata,
        KeywordsMetadata,
        IsSearchable,
        ResultPageManifestId,

        // Further columns of the landing page views that the DAL maps.
        EndDateAction,
        FolderPath,
        StagingHostDomainName,
        ProductionHostDomainName,
        InheritsPermissions,
        TemplateName,
        TemplateFileName,
        Screenshot,
        SocialChannels,
        ResultPageId,

        // The DAL's names of members above.
        ContentLanguage = LanguageId,
        /// <summary>
        /// An alias shares its target's number, so ContentType and Type are both 5, and Published
        /// and IsPublished are both 12; formatting such a value may give either name.
        /// </summary>
        ContentType = Type,
        Published = IsPublished,
        LastEditDate = DateModified,
        LastEditLastName = LastEditorLastName,
        LastEditFirstName = LastEditorFirstName,
        GoLive = GoLiveDate,
        Searchable = IsSearchable,
    }
}
