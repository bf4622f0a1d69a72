namespace Jallavik.Cms.Common
{
    using System;

    /// <summary>
    /// Typed enum for the custom property of the the Taxonomy data object
    /// </summary>
    public enum TaxonomyCustomProperty
    {
        /// <summary>
        /// Numbering is positional, so append new members instead of inserting them.
        /// </summary>
        Id,
        Name,
        Value,
        ValueType,
        DisplayValueType,
        IsEnabled,
        LanguageId,
        TaxonomyLanguageId,
        TaxonomyDisplayOrder
    }
}
