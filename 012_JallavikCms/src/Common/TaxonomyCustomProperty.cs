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
        TaxonomyDisplayOrder,
        /// <summary>
        /// The names the taxonomy DAL uses: the first ones name the members above, the others are the taxonomy's own columns.
        /// </summary>
        PropertyId = Id,
        PropertyName = Name,
        PropertyValue = Value,
        DataType = ValueType,
        PropertyStyleType = DisplayValueType,
        TaxonomyLanguage = TaxonomyLanguageId,
        BaseId = TaxonomyDisplayOrder + 1,
        TaxonomyParentId,
        TaxonomyLevel,
        TaxonomyName,
        TaxonomyPath,
        TaxonomyType,
        TaxonomyCreateDate,
        TaxonomyItemCount,
        TaxonomyIdPath,
        TaxonomyDescription,
        TemplateId,
        TemplateInherited,
        TemplateInheritedFrom,
        FolderId,
        Image,
        CategoryUrl,
        Visible,
        HasChildren
    }
}
