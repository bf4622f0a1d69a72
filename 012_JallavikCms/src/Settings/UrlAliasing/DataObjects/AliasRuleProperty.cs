using System;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    /// <param><seealso cref="AliasCriteria"/></param>
    public enum AliasRuleProperty
    {
        /// <summary>
        /// Alias rule fields for filtering and sorting. Keep the existing order, since ordinals can
        /// be stored or sent.
        /// </summary>
        Id,
        Type,
        LanguageId,
        SourceId,
        SiteId,
        FileExtensionId,
        PageTypeId,
        ExcludedPathId,
        SourceParamName,
        Prefix,
        IsEnabled,
        Name,
        TargetTemplateSource,
        AliasPriority,
        IsDeleted,
        // Named by 014's older alias managers; the rule table has no column for them.
        DateModified,
        AliasData,
        IsDefault,
        // Another name of Type (the alias strategies filter rules by it).
        RuleType = Type,
        // The name 027's automatic alias facade uses for the rule's priority.
        SortOrder = AliasPriority

    }
}
