using System;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// CallToActionProperty is an object through which the CTA Entity
    /// field names are referenced.  Class properties that types Critieria,
    /// use these values for determining which fields to sort by or apply
    /// a filter to.
    /// </summary>
    [Serializable]
    public enum CallToActionProperty
    {
        Id,
        FolderId,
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
        ExpireDate,
        IsArchived,
        EndDateActionType,
        LandingPageId,
        Destination,
        DisplayText,
        ImageId,
        Notes,
        IsSearchable
    }

    /// <summary>
    /// Serializable, so reordering members changes the stored numeric values.
    /// </summary>
    [Serializable]
    public enum CallToActionType
    {
        Image,
        Button,
        Link
    }
}
