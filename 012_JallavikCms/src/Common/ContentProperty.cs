using System;
using Jallavik.Cms.Common;

namespace Jallavik.Cms.Common
{
    /// <summary>
    /// ContentProperty is an object that the Content Entity
    /// field names are referenced.  Class properties that types Critieria,
    /// use these values for determining which fields to sort by or apply
    /// a filter to.
    /// </summary>
    public enum ContentProperty
    {
        /// <summary>
        /// Members are read by position, so append new fields rather than inserting them.
        /// </summary>
        Id,
        FolderId,
        FolderName,
        Title,
        Status,
        Type,
        SubType,
        LanguageId,
        DateCreated,
        DateModified,
        UserId,
        LastEditorLastName,
        LastEditorFirstName,
        XmlConfigurationId,
        IsPublished,
        GoLiveDate,
        EndDate,
        ExpireDate,
        Path,
        ContentPath,
        IsArchived,
        EndDateActionType,
        ExternalTypeId,
        InheritedFromId,
        IsSearchable,
        // Names the data layer (043) sorts content by.
        ContentType,
        StagingDomainName,
        ProduvtionDomainName,
        LastEditDate,
        InheritedFrom,
        FolderPath
    }

}
