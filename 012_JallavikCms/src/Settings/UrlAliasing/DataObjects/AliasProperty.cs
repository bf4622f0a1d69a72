using System;

namespace Jallavik.Cms.Settings.UrlAliasing.DataObjects
{
    /// <summary>State bag of properties whose values can specified in searches and selections.</summary>
    /// <param><seealso cref="AliasCriteria"/></param>
    public enum AliasProperty
    {
        /// <summary>
        /// Alias fields that criteria can filter and sort on. A stored or transmitted ordinal
        /// changes if members are reordered.
        /// </summary>
        Id,
        ConfigurationId,
        Alias,
        Target,
        LanguageId,
        SiteId,
        TargetId,
        NodeId,
        Type,
        IsDefault,
        QueryString,
        QueryStringAction,
        IsEnabled,
        // Other names callers use for the same properties.
        TargetURL = Target,
        Language = LanguageId,
        AliasType = Type,
        /// <summary>
        /// The name the form manager uses for the alias text.
        /// </summary>
        AliasName = Alias,
        TargetID = TargetId,
        ContentId = TargetId,
        OriginalTargetId = TargetId,
        /// <summary>
        /// The state of the alias's target (027's manual alias lists filter on it); the alias DAL's
        /// column map has no column for it.
        /// </summary>
        TargetState = 13
    }
}
