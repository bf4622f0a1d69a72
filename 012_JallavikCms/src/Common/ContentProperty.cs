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
        FolderPath,
        /// <summary>
        /// The names the content DAL uses: the first ones name the members above, the others are columns of the content views.
        /// </summary>
        EditorFirstName = LastEditorFirstName,
        EditorLastName = LastEditorLastName,
        StagingHostDomainName = StagingDomainName,
        ProductionHostDomainName = ProduvtionDomainName,
        EndDateAction = EndDateActionType,
        XmlInheritedFrom = InheritedFrom,
        CollectionOrder = FolderPath + 1,
        ExpireAction,
        IsPermissionsInherited,
        TemplateName,
        TemplateFileName
    }

}
